namespace Structures
{
    /// <summary>
    /// A setup template: an .exe in the templates folder whose name holds a brand's name, with the
    /// product version and file version read from its version resource.
    /// </summary>
    public class SetupTemplate
    {
        public int BrandID { get; set; }
        public string BrandName { get; set; }
        public string Version { get; set; }
        public string Build { get; set; }
        public string FilePath { get; set; }
        public int IntSoftwareVersion { get; set; }

        /// <summary>
        /// Trims Version and Build (an exe without a version resource gives null, kept as "") and
        /// weights Version into IntSoftwareVersion, so 6.5.3 gives 6005003.
        /// </summary>
        public void SetValues()
        {
            Version = (Version ?? "").Trim();
            Build = (Build ?? "").Trim();
            IntSoftwareVersion = HelpersAutoprov.SoftwareNEW.SoftwareVersionToInteger(Version);
        }
    }
}
