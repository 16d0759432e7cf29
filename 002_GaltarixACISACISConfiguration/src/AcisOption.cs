/*
 * COM-visible option values with four members, saved and read through the profile manager's
 * SaveOption and GetOption.
 */
using System;

namespace Galtarix.ACIS.ACISConfiguration
{
    [System.Runtime.InteropServices.Guid("1392A18D-1256-44ad-93D3-4FAC8B042428")]
 
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum AcisOption
    {
        None = 0,
        Default = 1,
		SiteNameNone=2,
		SiteNameDefault=3,
    }
    
    
}
