/*
 * Declares the dual COM interface used to seed the profile store: table types, rights,
 * administrator and everyone rights, the default everyone group and profiles, with HadInitialized
 * to report whether that has happened.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.PrivateProfileDataCom
{
    [ComVisible(true)]
    [InterfaceType(ComInterfaceType.InterfaceIsDual)]
    [Guid("8BDA02E8-4A62-4775-A9D7-3C4CFE774646")]
    public interface IProfilesInit
    {
        void InitProfileData();

        /// <summary>
        /// Every argument is passed by ref, so COM passes in/out pointers even for values that look
        /// like plain inputs.
        /// </summary>
        void InitRightTableTypes(ref int lTableType, ref string sName, ref string sPrimaryCol, ref string sNameCol, ref string sDescCol, ref string sDeletedCol);

        bool HadInitialized();

        void InitRightsTable(ref int lRightID, ref string sName, ref string sDesc);

        void InitAdminRights(ref int lTableType);

        void InitEveryOneRights(ref int lTableType);

        void DefaultEveryOneGroupToTable(ref int lTableType);
 
        void InitProfiles();

    }
}
