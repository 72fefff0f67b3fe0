namespace OutsideIn
{
    /// <summary>
    /// A file format the export engine knows, by its id there.
    /// </summary>
    public class FileFormat
    {
        public static readonly FileFormat FI_PDF = new FileFormat(1);
        public static readonly FileFormat FI_PDFA = new FileFormat(2);
        public static readonly FileFormat FI_PDFA_2 = new FileFormat(3);
        public static readonly FileFormat FI_TIFF = new FileFormat(4);

        private readonly int m_id;

        private FileFormat(int id)
        {
            m_id = id;
        }

        public int GetId()
        {
            return m_id;
        }
    }
}
