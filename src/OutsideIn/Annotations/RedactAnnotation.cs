namespace OutsideIn.Annotations
{
    /// <summary>
    /// A run of text, given by character counts from the start of the document, that is replaced
    /// by a label in the output.
    /// </summary>
    public class RedactAnnotation
    {
        public int StartCharCount { get; set; }
        public int EndCharCount { get; set; }
        public string Label { get; set; }
    }
}
