/*
 * Declares the dual COM interface for one user profile, holding key, user ID, name, description,
 * password and read-only values as VARIANTs, typed link, domain, SID and timeout values, and the
 * read-only Connected, LinkType, IsTemp and UniqueID.
 */
using System;
using System.Runtime.InteropServices;


namespace Galtarix.PrivateProfileDataCom
{
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [Guid("708EA70C-2898-47BA-965A-A6F9244DA352")]
    public interface IUserInfo
    {
        bool IsAdminUser();

        object ProfilePrimaryKey
        {
            set;
            get;
        }
        object UserID
        {
            set;
            get;
        }
        object name
        {
            set;
            get;
        }
        object Description
        {
            set;
            get;
            
        }
        object UserPwd
        {
            set;
            get;  
        }
        object ReadOnly
        {
            set;
            get;
        }
        bool Linked
        {
            set;
            get;
        }

        int DomainID
        {
            set;
            get;
        }
       
        IDomainInfo Domain
        {
            set;
            get;
        }

        string SID
        {
            set;
            get;
        }

        bool Connected
        {
            get;
        }

        string LinkType
        {
            get;
        }

        bool IsTemp
        {
            get;
        }

        string UniqueID
        {
            get; 
        }

        /// <summary>
        /// TimeOut is typed int here, while IProfileData exposes the session TimeOut as object.
        /// </summary>
        int TimeOut
        {
            set;
            get;
        }

    }
}
