/*
 * Registers a COM class whose members do no work. Seven of its eight members throw
 * NotImplementedException, and InitProfiles throws a plain System.Exception. A COM client calling
 * any of them therefore gets a failure result rather than data, and no state is kept between
 * calls.
 */
using System;
using System.Runtime.InteropServices;

namespace Galtarix.PrivateProfileDataCom
{
  [ComVisible(true)]
  [ClassInterface(ClassInterfaceType.None)]
  [Guid("FF2AA260-28E0-4126-8E85-4F4B98F3AD9C")]
  [ProgId("PrPFData.ProfilesInit")]
  public class ProfilesInit : IProfilesInit
  {
    public void InitProfileData()
    {
      throw new NotImplementedException("This public function has been removed");
     }
    
    /// <summary>
    /// The ref parameters are never read or assigned, because the body throws before touching them.
    /// </summary>
    public void InitRightTableTypes(ref int lTableType, ref string sName, ref string sPrimaryCol, ref string sNameCol, ref string sDescCol, ref string sDeletedCol)
    {
      throw new NotImplementedException("This public function has been removed");
     }
    
    public bool HadInitialized()
    {
      throw new NotImplementedException("This public function has been removed");
    }
    public void InitRightsTable(ref int lRightID, ref string sName, ref string sDesc)
    {
      throw new NotImplementedException("This public function has been removed");
     }
    public void InitAdminRights(ref int lTableType)
    {
      throw new NotImplementedException("This public function has been removed");
    }

    public void InitEveryOneRights(ref int lTableType)
    {
      throw new NotImplementedException("This public function has been removed");
    }

    public void DefaultEveryOneGroupToTable(ref int lTableType)
    {
      throw new NotImplementedException("This public function has been removed");
   }
    /// <summary>
    /// Throws the base Exception type, so a handler that only catches NotImplementedException will
    /// not stop it.
    /// </summary>
    public void InitProfiles()
    {
      throw new System.Exception("The method or operation is not implemented.");
    }
 }
}
