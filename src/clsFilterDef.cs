/*
 * Holds the filter choices as process-wide static flags in five groups: media type, video format,
 * audio format, audio language and subtitle language. clsFiltrering reads these flags while it
 * checks each title, so the values set here when a run starts decide which rows survive. The
 * checks treat a group with every flag false as no restriction. Any true flag in a group is one
 * accepted option, so options combine as OR inside a group and AND across groups.
 */
using ObteVio;

namespace ObteVio
{
    public class clsFilterDef
    {
        /// <summary>
        /// The backing fields are static, so every caller and every clsFiltrering instance share
        /// one set of choices. The flags keep their values between filtering runs until they are
        /// set again.
        /// </summary>
        private static bool _MediaDVD;
        private static bool _MediaBluray;
        private static bool _Media4KUHD;
        private static bool _VideoFullscreen;
        private static bool _VideoWidescreen;
        private static bool _AudioAtmos;
        private static bool _AudioLossless;
        private static bool _LangEnglish;
        private static bool _LangFrench;
        private static bool _LangGerman;
        private static bool _LangSpanish;
        private static bool _SubEnglish;
        private static bool _SubFrench;
        private static bool _SubGerman;
        private static bool _SubSpanish;

        /// <summary>
        /// Sets every flag to false before first use. This is the state in which each group's check
        /// lets every title through, so an untouched filter removes nothing.
        /// </summary>
        static clsFilterDef()
        {
            _MediaDVD = false;
            _MediaBluray = false;
            _Media4KUHD = false;
            _VideoFullscreen = false;
            _VideoWidescreen = false;
            _AudioAtmos = false;
            _AudioLossless = false;
            _LangEnglish = false;
            _LangFrench = false;
            _LangGerman = false;
            _LangSpanish = false;
            _SubEnglish = false;
            _SubFrench = false;
            _SubGerman = false;
            _SubSpanish = false;
        }

        public static bool MediaDVD { get => _MediaDVD; set => _MediaDVD = value; }

        public static bool MediaBluray { get => _MediaBluray; set => _MediaBluray = value; }

        public static bool Media4KUHD { get => _Media4KUHD; set => _Media4KUHD = value; }

        public static bool VideoFullscreen { get => _VideoFullscreen; set => _VideoFullscreen = value; }
        
        public static bool VideoWidescreen { get => _VideoWidescreen; set => _VideoWidescreen = value; }
        
        public static bool AudioAtmos { get => _AudioAtmos; set => _AudioAtmos = value; }
        
        public static bool AudioLossless { get => _AudioLossless; set => _AudioLossless = value; }

        public static bool LangEnglish { get => _LangEnglish; set => _LangEnglish = value; }

        public static bool LangFrench { get => _LangFrench; set => _LangFrench = value; }

        public static bool LangGerman { get => _LangGerman; set => _LangGerman = value; }
        
        public static bool LangSpanish { get => _LangSpanish; set => _LangSpanish = value; }

        public static bool SubEnglish { get => _SubEnglish; set => _SubEnglish = value; }

        public static bool SubFrench { get => _SubFrench; set => _SubFrench = value; }

        public static bool SubGerman { get => _SubGerman; set => _SubGerman = value; }

        public static bool SubSpanish { get => _SubSpanish; set => _SubSpanish = value; }
    }
}
