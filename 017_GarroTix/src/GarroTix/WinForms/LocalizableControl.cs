namespace GarroTix.WinForms
{
	using System.ComponentModel;
	using System.Drawing;
	using System.Windows.Forms;
	using System.Threading;
	using System.Reflection;
	using System.Globalization;
	
	/// <summary>
	/// 	This is our base class for all "controls" in our product (i.e. client forms, custom controls, etc.).
	/// 
	/// 	Our base class is responsible for localizing the controls, using the
	/// 	locale strings of the derived control's resources.
	/// </summary>
	[DesignTimeVisible( false )]
	public class LocalizableControl : UserControl, ILocalizableControl
	{
		protected override void Dispose( bool disposing )
		{
			if( disposing && this.components != null )
			{
				this.components.Dispose();
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
		}

		private System.ComponentModel.IContainer components = null;

		public LocalizableControl()
		{
			this.InitializeComponent();
		}



		/// <summary>
		/// The UI culture stays changed on the calling thread after this returns, so later resource
		/// lookups on that thread use it too.
		/// </summary>
		public virtual void ApplyCulture( CultureInfo culture )
		{
			// adjust the current thread's culture...
			Thread.CurrentThread.CurrentUICulture = culture;

			// get the resource manager, create it with a type of the
			// derived type so, we get a pointer to the derived resx
			// file of whatever control this is being applied against :-)
			ComponentResourceManager mgr = new ComponentResourceManager( this.GetType() );

			// let's go get a list of the controls that we need to apply
			// the resource space
			//
			// NOTE: Can't use recursion, since it seemed to miss certain
			//       controls....  which is wrong!!!
			FieldInfo[] fields = this.GetType().GetFields( BindingFlags.DeclaredOnly | BindingFlags.Instance | BindingFlags.NonPublic );

			// NOTE: you cannot walk the list of child controls on
			//       this control.  That is, you get unpredictable
			//       results when using Controls property.
			//       Yes, you will get "some" controls, but not "all"
			//
			//       I.E. you really need to walk the 'fields' data structure
			//       AND call SuspendLayout & ResumeLayout() on the controls
			//       in question.
			this.SuspendLayout();
			// Fields come only from the most-derived type, so controls declared in an intermediate
			// base class are neither suspended nor translated.
			for( int i = 0; i < fields.Length; ++i )
			{
				if(fields[i].FieldType.IsSubclassOf(typeof(Control)))
				{
					// we only need to call SuspendLayout()/ResumeLayout() to make sure
					// that layout is NOT performed while the captions are applied!!!
					fields[i].FieldType.InvokeMember( "SuspendLayout", BindingFlags.InvokeMethod, null, fields[i].GetValue(this), null );
				}
			}

			// apply values to self,
			string sCaption = mgr.GetString( "$this.Text" );
			// A missing resource yields null, so the current caption is kept.
			if( sCaption != null )
				this.Text = sCaption;


			for(int i = 0; i < fields.Length; ++i)
			{
				// Any field with a string Text property qualifies, not only controls, so
				// non-control components with a Text property are translated as well.
				if(fields[i].FieldType.GetProperty("Text", typeof(string)) != null)
				{
					// Keys follow the designer's naming, such as "okButton.Text" for a field named
					// okButton.
					sCaption = mgr.GetString( fields[i].Name+".Text" );
					if( sCaption != null )
						fields[i].FieldType.InvokeMember( "Text", BindingFlags.SetProperty, null, fields[i].GetValue(this), new object[]{sCaption} );
				}
			}


			// ok now iterate over each control, and
			// resume its layout!
			for( int i = 0; i < fields.Length; ++i )
			{
				// Passing false keeps each child from laying out on its own, and the single
				// PerformLayout below then lays out the whole control once.
				if(fields[i].FieldType.IsSubclassOf(typeof(Control)))
				{
					// resume layout...
					// we will NOT be performing layout on the sub-control...
					fields[i].FieldType.InvokeMember( "ResumeLayout", BindingFlags.InvokeMethod, null, fields[i].GetValue(this), new object[]{false} );
				}
			}
			this.ResumeLayout( false );
			this.PerformLayout();

			// NOTE: We need to manually call RecreateHandle in order for the
			//       controls to be repainted correctly once the culture
			//       has been applied.
			this.RecreateHandle();
		}
	}
}
