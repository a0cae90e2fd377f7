using nt;

namespace zenleMex
{
    // any app that is configurable 
    // should have a static field named options
    static public class StaticDataExtension
    {
        /// <summary>
        /// The static field name that a configurable app's options must use.
        /// </summary>
        public const string cstName = "options";

        public static Options Load()
        {
            return new Options();
        }

        /// <summary>
        /// Load always returns a new default Options, and Save writes nothing.
        /// </summary>
        public static void Save(this Options o)
        {

        }
    }

    public partial class Options
    {
    }
    
}
