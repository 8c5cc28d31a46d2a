/*
 * A WinForms binding that, when the target type carries a TypeConverter attribute, converts the
 * control's value itself and writes the result straight into the data source.
 */
using System.ComponentModel;
using System.Windows.Forms;


namespace GarroTix.Utility
{
    public class BindingWithConverter : Binding
    {
        public BindingWithConverter(string propertyName, object dataSource, string dataMember) : base(propertyName, dataSource, dataMember)
        {

        }

        protected override void OnParse(ConvertEventArgs cevent)
        {
            // Only attributes declared directly on the target type count. The converter type is
            // resolved from its name and created with a parameterless constructor.
            object[] attrs = cevent.DesiredType.GetCustomAttributes(typeof(TypeConverterAttribute), false);

            try
            {
                if (attrs.Length > 0)
                {
                    TypeConverterAttribute tc = (TypeConverterAttribute)attrs[0];
                    TypeConverter p = (TypeConverter)Poly.Instanciraj(System.Type.GetType(tc.ConverterTypeName));
                    object result = p.ConvertFrom(cevent.Value);

                    // The source property is set by reflection instead of handing the value back
                    // through cevent. Any exception in this path is caught and ignored, so the
                    // source keeps its previous value.
                    Poly.SetValue(this.DataSource, this.BindingMemberInfo.BindingField, result);
                }
                else
                {
                    base.OnParse(cevent);
                }

            }
            catch
            {

            }        
        }
    }
}
