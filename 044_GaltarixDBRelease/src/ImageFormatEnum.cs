/*
 * Integer codes identifying image file formats, each paired with a compression scheme.
 */
namespace Galtarix.DBRelease 
{
	public enum ImageFormatEnum : int 
	{
		MTIFF_G4 = 0,
		MTIFF_G31D = 1,
		MTIFF_RAW = 2,
		MTIFF_G32D = 3,
		/// <summary>
		/// Codes are not contiguous: 4, 10, 13 and 15 are unused.
		/// </summary>
		MTIFF_JPEG = 5,
		TIFF_G4 = 6,
		TIFF_G31D = 7,
		TIFF_RAW = 8,
		TIFF_G32D = 9,
		TIFF_JPEG = 11,
		PCX_PACKBYTES = 12,
		JPG_JPEG = 14,
		MTIFF_LZW = 16
    }
}
