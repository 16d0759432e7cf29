using Galtarix.AscentCaptureModule;

namespace Galtarix.AscentCapture.Scripting
{
    /// <summary>
    /// Constructors of the post field event arguments, as the NetScripting set has them: the
    /// entered value replaces the field value at construction.
    /// </summary>
    public sealed partial class PostFieldEventArgs
    {
        public PostFieldEventArgs(IndexField oIndexField, string strEnteredValue)
        {
            m_strPreviousValue = oIndexField.Value;
            oIndexField.Value = strEnteredValue;
            m_oIndexField = oIndexField;
        }

        public PostFieldEventArgs(BatchField oIndexField, string strEnteredValue)
        {
            m_strPreviousValue = oIndexField.Value;
            oIndexField.Value = strEnteredValue;
            m_oIndexField = oIndexField;
        }
    }
}
