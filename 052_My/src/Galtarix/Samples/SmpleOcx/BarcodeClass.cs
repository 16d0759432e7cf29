/*
 * Wraps numeric barcode and patch-code type flags as name/value items and keeps the power-of-two
 * flag constants used by scanning settings. BarCode and PatchCode each expose a static factory
 * that accepts only single recognised values. The factory then builds the item through a private
 * constructor, which looks up a readable name for the stored integer. The shared NameValuePair
 * base keeps the integer in ItemData and returns the name from ToString. ExceptionHandler joins a
 * caller message with an exception's text and shows it in a modal message box.
 */
using Microsoft.VisualBasic;

namespace Galtarix.Samples.SmpleOcx
{
    /// <summary>
    /// A barcode type item whose value is one of the flag constants below and whose text is a fixed
    /// readable name for that flag.
    /// </summary>
    public class BarCode : NameValuePair
    {
        public const int KIBARTYPE3OF9 = 1;
        public const int KIBARTYPE2OF5 = 2;
        public const int KIBARTYPE128 = 4;
        public const int KIBARTYPEEAN = 8;
        public const int KIBARTYPEUPCA = 16;
        public const int KIBARTYPEUPCE = 32;
        public const int KIBARTYPECODABAR = 64;
        public const int KIBARTYPECODE93 = 128;
        public const int KIBARTYPEPOSTNET = 256;
        public const int KIBARTYPELINEAR2OF5 = 512;
        public const int KIBARTYPEAZ = 1024;
        public const int KIBARTYPEPDF417 = 2048;
        public const int KIBARTYPEDM = 4096;
        public const int KIBARTYPEMC = 8192;
        public const int KIBARTYPEQR = 16384;
        /// <summary>
        /// Equals the sum of every single flag from 1 to 16384, which is 2^15 - 1, so all fifteen
        /// type bits are set.
        /// </summary>
        public const int KIBARTYPEALLCAP = 32767;

        public const int ALL_BAR_TYPES = KIBARTYPE3OF9 |
            KIBARTYPE2OF5 |
            KIBARTYPE128 |
            KIBARTYPEEAN |
            KIBARTYPEUPCE |
            KIBARTYPECODABAR |
            KIBARTYPECODE93 |
            KIBARTYPEAZ |
            KIBARTYPEPDF417 |
            KIBARTYPEDM |
            KIBARTYPEMC |
            KIBARTYPEQR;
        
        /// <summary>
        /// Returns null rather than throwing when the value is not accepted, so callers must check
        /// the result before using it.
        /// </summary>
        public static BarCode CreateBarCode(int barCodeType)
        {
            int argnType = barCodeType;

            // The test is exact equality, so a combined mask such as 3 (3OF9 | 2OF5) or
            // ALL_BAR_TYPES matches no branch and yields null.
            if (argnType == KIBARTYPE3OF9 || 
                argnType == KIBARTYPE2OF5 || 
                argnType == KIBARTYPE128 || 
                argnType == KIBARTYPEEAN || 
                argnType == KIBARTYPEUPCA || 
                argnType == KIBARTYPEUPCE || 
                argnType == KIBARTYPECODABAR || 
                argnType == KIBARTYPECODE93 || 
                argnType == KIBARTYPEPOSTNET || 
                argnType == KIBARTYPELINEAR2OF5 || 
                argnType == KIBARTYPEAZ || 
                argnType == KIBARTYPEPDF417 || 
                argnType == KIBARTYPEDM || 
                argnType == KIBARTYPEMC || 
                argnType == KIBARTYPEQR)
            {
                return new BarCode(barCodeType);
            }
            else
                return null;
        }
        
        /// <summary>
        /// The base receives an empty name first because a base constructor argument cannot call
        /// this instance method; the name is filled in straight after.
        /// </summary>
        private BarCode(int barCodeType) : base("", barCodeType)
        {
            _name = GetBarcodeTypeName(barCodeType);
        }

        /// <summary>
        /// Maps a single flag to its display name through an ordered chain of equality tests; a
        /// value that matches no test keeps the default text.
        /// </summary>
        private string GetBarcodeTypeName(int nType)
        {
            string strName = "Unknown BarType";

            if (nType == KIBARTYPE128)
                strName = "Code128";
            else if (nType == KIBARTYPE3OF9)
                strName = "Code 39 (3 of 9)";
            else if (nType == KIBARTYPECODABAR)
                strName = "Codabar";
            else if (nType == KIBARTYPECODE93)
                strName = "Code 93";
            else if (nType == KIBARTYPEEAN)
                strName = "EAN 8 And 13";
            else if (nType == KIBARTYPE2OF5)
                strName = "Interleaved 2 of 5";
            else if (nType == KIBARTYPELINEAR2OF5)
                strName = "Linear 2 of 5";
            else if (nType == KIBARTYPEPOSTNET)
                strName = "Postnet";
            else if (nType == KIBARTYPEUPCA)
                strName = "UPC-A";
            else if (nType == KIBARTYPEUPCE)
                strName = "UPC-E";
            else if (nType == KIBARTYPEQR)
                strName = "QR-Code";
            else if (nType == KIBARTYPEMC)
                strName = "MaxiCode";
            else if (nType == KIBARTYPEDM)
                strName = "Data Matrix";
            else if (nType == KIBARTYPEPDF417)
                strName = "PDF 417x";
            else if (nType == KIBARTYPEAZ)
                strName = "Aztec Code";
            
            return strName;
        }
    }
    
    /// <summary>
    /// Groups flag sets for scan colour mode, contrast, density and page size; each option is one
    /// bit, and each ALLCAP value ORs the bits of its group.
    /// </summary>
    sealed class Constants
    {
        public const int KSSCANCOLORMODEBITONAL = 1;
        public const int KSSCANCOLORMODE16MCOLOR = 2;
        public const int KSSCANCOLORMODE256COLOR = 4;
        public const int KSSCANCOLORMODE256GRAY = 8;
        public const int KSSCANCOLORMODE16GRAY = 16;
        /// <summary>
        /// 1 + 2 + 4 + 8 + 16 = 31, so every colour mode bit is set.
        /// </summary>
        public const int KSSCANCOLORMODEALLCAP = 31;

        public const int KGCONTRAST1 = 1;
        public const int KGCONTRAST2 = 2;
        public const int KGCONTRAST3 = 4;
        public const int KGCONTRAST4 = 8;
        public const int KGCONTRAST5 = 16;
        public const int KGCONTRAST6 = 32;
        public const int KGCONTRAST7 = 64;
        public const int KGCONTRAST8 = 128;
        public const int KGCONTRASTAUTO = 256;
        public const int KGCONTRASTPANEL = 512;
        public const int KGCONTRASTPERCENT = 32768;
        /// <summary>
        /// The bits 1 through 512 sum to 1023, and adding the percent bit 32768 gives 33791.
        /// </summary>
        public const int KGCONTRASTALLCAP = 33791;

        public const int KGDENSITY1 = 1;
        public const int KGDENSITY2 = 2;
        public const int KGDENSITY3 = 4;
        public const int KGDENSITY4 = 8;
        public const int KGDENSITY5 = 16;
        public const int KGDENSITY6 = 32;
        public const int KGDENSITY7 = 64;
        public const int KGDENSITY8 = 128;
        public const int KGDENSITYAUTO = 256;
        public const int KGDENSITYPANEL = 512;
        public const int KGDENSITYPERCENT = 32768;
        public const int KGDENSITYALLCAP = 33791;

        public const int KGSIZEA0 = 1;
        public const int KGSIZEA1 = 2;
        public const int KGSIZEA2 = 4;
        public const int KGSIZEA3 = 8;
        public const int KGSIZEA4 = 16;
        public const int KGSIZEA5 = 32;
        public const int KGSIZEB = 64;
        public const int KGSIZELETTER = 128;
        public const int KGSIZEB0 = 256;
        public const int KGSIZEB1 = 512;
        public const int KGSIZEB2 = 1024;
        public const int KGSIZEB3 = 2048;
        public const int KGSIZEB4 = 4096;
        public const int KGSIZEB5 = 8192;
        public const int KGSIZEB6 = 16384;
        public const int KGSIZELEGAL = 32768;
        public const int KGSIZEPANEL = 65536;
        public const int KGSIZECOUPON = 131072;
        public const int KGSIZEPERSONAL = 262144;
        public const int KGSIZEBUSINESS = 524288;
        public const int KGSIZEMAX = 4194304;
        public const int KGSIZEMIN = 33554432;
        /// <summary>
        /// The bits 1 through 524288 sum to 1048575; adding MAX (4194304) and MIN (33554432) gives
        /// 38797311.
        /// </summary>
        public const int KGSIZEALLCAP = 38797311;
    }

    class ExceptionHandler
    {
        /// <summary>
        /// Shows the caller's text, a space and the exception message in one OK-only box; the ref
        /// string is only read here, never changed.
        /// </summary>
        public static void HandleException(ref string strMessage, System.Exception ex)
        {
            Interaction.MsgBox(strMessage + " " + ex.Message, MsgBoxStyle.OkOnly, null);
        }
    }

    /// <summary>
    /// A display name paired with an integer value; the fields are public and can be changed after
    /// construction.
    /// </summary>
    public class NameValuePair
    {
        public string _name;
        public int _value;

        public NameValuePair(string name, int value)
        {
            _name = name;
            _value = value;
        }

        /// <summary>
        /// Reads and writes the same field as _value, so the value can be set through either the
        /// property or the field.
        /// </summary>
        public int ItemData
        {
            get
            {
                return _value;
            }
            set
            {
                _value = value;
            }
        }

        /// <summary>
        /// Returns the name rather than the number, so anything that turns the item into text shows
        /// the readable label.
        /// </summary>
        public override string ToString()
        {
            return _name;
        }
    }

    /// <summary>
    /// A patch code item built the same way as BarCode, using its own flag values and names.
    /// </summary>
    public class PatchCode : NameValuePair
    {
        public const int KIPATCHNONE = 0x0;
        public const int KIPATCH3 = 1;
        public const int KIPATCH2 = 2;
        public const int KIPATCHT = 4;
        public const int KIPATCH1 = 8;
        public const int KIPATCH4 = 16;
        public const int KIPATCH6 = 32;
        public const int KIPATCHALL = 48;
        
        /// <summary>
        /// Accepts the six single patch flags and KIPATCHALL (48); any other value, KIPATCHNONE
        /// included, gives null.
        /// </summary>
        public static PatchCode CreatePatchCode(int patchType)
        {
            int argnType = patchType;

            if (argnType == KIPATCH1 || 
                argnType == KIPATCH2 || 
                argnType == KIPATCH3 || 
                argnType == KIPATCH4 || 
                argnType == KIPATCH6 || 
                argnType == KIPATCHT || 
                argnType == KIPATCHALL)
            {
                return new PatchCode(patchType);
            }
            else
                return null;
        }
        
        /// <summary>
        /// As in BarCode, the base gets an empty name that GetName replaces at once.
        /// </summary>
        private PatchCode(int patchType) : base("", patchType)
        {
            _name = GetName(patchType);
        }
        
        /// <summary>
        /// Picks the name with a switch on the exact value; a value with no case keeps the default
        /// "None", while KIPATCHNONE gives an empty string.
        /// </summary>
        private string GetName(int nType)
        {
            string strName = "None";
            
            switch (nType)
            {
                case KIPATCH1:
                    strName = "Patch I";
                    break;
                case KIPATCH2:
                    strName = "Patch II";
                    break;
                case KIPATCH3:
                    strName = "Patch III";
                    break;
                case KIPATCH4:
                    strName = "Patch IV";
                    break;
                case KIPATCH6:
                    strName = "Patch VI";
                    break;
                case KIPATCHT:
                    strName = "Patch T";
                    break;
                case KIPATCHALL:
                    strName = "All Patch Codes";
                    break;
                case KIPATCHNONE:
                    strName = "";
                    break;
            }
            
            return strName;
        }
    }
}
