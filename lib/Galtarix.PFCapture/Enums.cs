namespace Galtarix.PFCapture
{
  /// <summary>The table types of rights, as the data layer numbers them.</summary>
  public static class FrDb
  {
    public enum eTableType
    {
      eeRightsTable = 1,
      eeProcessTable = 2,
      eeBatchDefIDTable = 3,
      eePTUserAllocationRights = 4
    }
  }

  /// <summary>The table types under the names the conversion tools use.</summary>
  public enum TableType
  {
    NODE_PROFILE = 1
  }

  /// <summary>The rights of the rights table under the names the conversion tools use.</summary>
  public enum ProfileRight
  {
    ADMIN_RIGHT = 1
  }
}
