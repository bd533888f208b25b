/*
 * Provides one shared Localizer that looks up strings by key in the StringResource resources
 * embedded in this assembly; GetInstance creates it on first call and returns it afterwards.
 */
using System;
using System.Text;
using System.Resources;

namespace TalbeNia.Shared
{
    public class Localizer
    {
        private static Localizer _instance;
        private ResourceManager _resourceManager;

        private Localizer()
        {
            _resourceManager =
                new ResourceManager("TalbeNia.Shared.Localize.StringResource", this.GetType().Assembly);
        }

        public static Localizer GetInstance()
        {
            if (_instance == null)
            {
                _instance = new Localizer();
            }

            return _instance;
        }
        
        public String this[String key]
        {
            get
            {
                // The lookup uses the current UI culture, and a key with no resource returns null.
                return _resourceManager.GetString(key);
            }
        }
    }
}
