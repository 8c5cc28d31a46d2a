/*
 * Command that carries a key, caption, description and an arbitrary data object; Execute ignores
 * its argument and returns null.
 */
using GarroTix.Orion;

namespace GarroTix.Orion.Extensions
{
	public class LiteralCommand : CommandBase
	{
		object data;
		public LiteralCommand()
		{
			Key = "LiteralCommand";
			Caption = "Literal";
			Description = "Literal";
		}

		/// <summary>
		/// This constructor leaves Data null.
		/// </summary>
		public LiteralCommand(string key, string caption, string description)
		{
			Key = key;
			Caption = caption;
			Description = description;
		}

		/// <summary>
		/// Chaining to the parameterless constructor sets the default key, caption and description
		/// before Data is assigned.
		/// </summary>
		public LiteralCommand(object o) : this()
		{
			Data = o;
		}

		public object Data
		{
			get { return data;} 
			set { data = value;}
		}

		public override object Execute(object args)
		{
			return null;
		}

	}
}
