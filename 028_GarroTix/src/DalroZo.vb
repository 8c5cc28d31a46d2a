Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
<Assembly: CLSCompliant(True)> 
