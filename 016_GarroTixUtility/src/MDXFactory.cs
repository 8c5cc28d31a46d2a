/*
 * Holds one string, set at construction and exposed through an overridable property.
 */
namespace GarroTix.Utility
{
    public class MDXFactory
    {
        private string code = "";

        public MDXFactory(string code)
        {
            this.code = code;
        }

        public virtual string Code
        {
            get { return code; }
            set { code = value; }
        }

    }
}
