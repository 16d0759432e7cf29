'---------------------------------------------------------------------
' Form   : Galtarix.Samples.PanelReg.PanelReg
' Comments : A configuration tool to create and delete OCX Panels
'            from the WRAP.REG file using Visual Basic.
'---------------------------------------------------------------------
' Change History
'---------------------------------------------------------------------
' Date     | Description of Changes                         | Version
'--------------------------------------------------------------------|
' 13Mar00  | Comments Added                                 | 1.000.02
' 24Feb01  | Removed Listbox, logically changed controls on | 1.000.06
'          | form                                           |
'----------------------------------------------------------------------
Option Strict Off
Option Explicit On
Imports Microsoft.Win32
Imports System.Resources
Imports System.Reflection

''' <summary>
''' This form writes one user panel entry under HKEY_LOCAL_MACHINE for each checked capture
''' module. Writing there needs rights to that hive.
''' </summary>
Friend Class PanelReg
       Inherits System.Windows.Forms.Form
	
	' Resource manager for the string table resources of this
	' program.
       Private m_RM As ResourceManager
	
	' Set the resource name for which file the resources will
	' come from.  It is a string table resource to make it easy
	' to change from one language to another.
       Private Const RESOURCE_NAME As String = "ProjectResources"
	
	' These names are used for the create and delete keys function.
       Private Const KEY_SCAN As String = "Ascent Capture - Scan"
       ''' <summary>
       ''' These names are inserted into the registry path. They must match the module subkey names
       ''' exactly, or new keys are created beside the real ones.
       ''' </summary>
       Private Const KEY_INDEX As String = "Ascent Capture - Validation"
       Private Const KEY_VERIFY As String = "Ascent Capture - Verification"
       Private Const KEY_QC As String = "Ascent Capture - Quality Control"
	
       Public Sub New()
           MyBase.New()
           ' This must run before InitializeComponent, because ApplyResources there looks up
           ' resources for the thread's current UI culture.
           Utility.SetThreadUILanguage(System.Threading.Thread.CurrentThread)
           InitializeComponent()
       End Sub

	'----------------------------------------------------------------------
	' Function : UserPanelRegTool_Load
	' Input    : Standard loading subroutine inputs
	' Comments : Initialize the data on the form.
	'----------------------------------------------------------------------
       Private Sub UserPanelRegTool_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
           ' The combos are DropDownList, so setting Text selects the matching item. Each combo
           ' starts at a different location, and the chosen text becomes part of the menu
           ' registry path, so item spellings must not change.
           cmbRuntimeMenu1.Items.Add("MenuBar")
           cmbRuntimeMenu1.Items.Add("Batch")
           cmbRuntimeMenu1.Items.Add("Document")
           cmbRuntimeMenu1.Items.Add("Page")
           cmbRuntimeMenu1.Text = "MenuBar"
           cmbRuntimeMenu2.Items.Add("MenuBar")
           cmbRuntimeMenu2.Items.Add("Batch")
           cmbRuntimeMenu2.Items.Add("Document")
           cmbRuntimeMenu2.Items.Add("Page")
           cmbRuntimeMenu2.Text = "Batch"
           cmbRuntimeMenu3.Items.Add("MenuBar")
           cmbRuntimeMenu3.Items.Add("Batch")
           cmbRuntimeMenu3.Items.Add("Document")
           cmbRuntimeMenu3.Items.Add("Page")
           cmbRuntimeMenu3.Text = "Document"
           cmbRuntimeMenu4.Items.Add("MenuBar")
           cmbRuntimeMenu4.Items.Add("Batch")
           cmbRuntimeMenu4.Items.Add("Document")
           cmbRuntimeMenu4.Items.Add("Page")
           cmbRuntimeMenu4.Text = "Page"
       End Sub

       '   --------------------------------------------------------------------
       '   Function : cmdSave_Click
       '   Input    : Standard loading subroutine inputs
       '   Comments: Adds the Panel to the WRAP.REG file
       '   --------------------------------------------------------------------
       Private Sub cmdSave_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdSave.Click
           Dim AssemblyToLoad As Assembly

           Try
               'Make sure at least one module is checked
               If chkScan.CheckState = System.Windows.Forms.CheckState.Unchecked And chkQC.CheckState = System.Windows.Forms.CheckState.Unchecked And chkValidation.CheckState = System.Windows.Forms.CheckState.Unchecked And chkVerification.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                   ' Both buttons require at least one module so that there is a registry branch
                   ' to act on.
                   MsgBox("Check at least one module.")
                   Exit Sub
               End If

               'Check to make sure all required fields are filled in
               If txtPanelName.Text = "" Or txtDisplayName.Text = "" Or txtProgID.Text = "" Or txtMenuBarMenu.Text = "" Then
                   ' The MenuBar text is required here, although AddMenus only uses it when a row
                   ' targets the MenuBar location.
                   MsgBox("Required field(s) missing.")
                   Exit Sub
               End If

               'Get the executing assembly
               AssemblyToLoad = Assembly.GetExecutingAssembly()

               'Setup the resource manager
               m_RM = New ResourceManager(RESOURCE_NAME, AssemblyToLoad)

               'Add the registry entries
               If chkScan.CheckState Then
                   ' Modules are handled in a fixed order: Scan, QC, Validation, Verification.
                   ' The first failure stops the loop, and modules handled before it keep their
                   ' new keys.
                   If Not CreateKeys(KEY_SCAN) Then
                       Exit Sub
                   End If
               End If
               ' With Option Strict Off, CheckState converts to Boolean, so Checked (1) and
               ' Indeterminate (2) both count as selected.
               If chkQC.CheckState Then
                   If Not CreateKeys(KEY_QC) Then
                       Exit Sub
                   End If
               End If
               If chkValidation.CheckState Then
                   If Not CreateKeys(KEY_INDEX) Then
                       Exit Sub
                   End If
               End If
               If chkVerification.CheckState Then
                   If Not CreateKeys(KEY_VERIFY) Then
                       Exit Sub
                   End If
               End If
               MsgBox("The OCX Panel was added successfully.")
           Catch excep As System.Exception
               ' Reached when CreateKeys rethrows. Validation failures return False instead and
               ' end at the Exit Sub lines without reaching here.
               MsgBox("Unexpected error in cmdSaveError. " & excep.Message)
           End Try
       End Sub

       '   --------------------------------------------------------------------
       '   Function : cmdRemove_Click
       '   Input    : Standard loading subroutine inputs
       '   Comments: Calls the delete keys function to remove the OCX Panel from
       '             the WRAP.REG file
       '   --------------------------------------------------------------------
       Private Sub cmdRemove_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRemove.Click
           Dim AssemblyToLoad As Assembly

           Try
               'Make sure at least one module is checked
               If chkScan.CheckState = System.Windows.Forms.CheckState.Unchecked And chkQC.CheckState = System.Windows.Forms.CheckState.Unchecked And chkValidation.CheckState = System.Windows.Forms.CheckState.Unchecked And chkVerification.CheckState = System.Windows.Forms.CheckState.Unchecked Then
                   MsgBox("Check at least one module.")
                   Exit Sub
               End If

               'Get the executing assembly
               AssemblyToLoad = Assembly.GetExecutingAssembly()

               'Setup the resource manager
               m_RM = New ResourceManager(RESOURCE_NAME, AssemblyToLoad)

               'Delete the registry entries
               If chkScan.CheckState Then
                   If Not DeleteKeys(KEY_SCAN) Then
                       Exit Sub
                   End If
               End If
               If chkQC.CheckState Then
                   If Not DeleteKeys(KEY_QC) Then
                       Exit Sub
                   End If
               End If
               If chkValidation.CheckState Then
                   If Not DeleteKeys(KEY_INDEX) Then
                       Exit Sub
                   End If
               End If
               If chkVerification.CheckState Then
                   If Not DeleteKeys(KEY_VERIFY) Then
                       Exit Sub
                   End If
               End If
               MsgBox("The OCX Panel was removed successfully.")
           Catch excep As System.Exception
               MsgBox("Unexpected error in cmdRemoveError. " & excep.Message)
           End Try
       End Sub

       '   --------------------------------------------------------------------
       '   Function : CreateKeys
       '   Input    : Application key name
       '   Comments: Add keys to the registry
       '   --------------------------------------------------------------------
       Private Function CreateKeys(ByRef strKey As String) As Boolean
           Dim regKey As RegistryKey = Nothing
           Dim strRegistryKey As String
           Dim excep As System.Exception

           ' Defaults to success. Each size check sets False and exits, and Finally still closes
           ' the key. DisplayName and ProgID are already written by then.
           CreateKeys = True
           Try
               ' Create the main key:
               strRegistryKey = "Software\Galtarix Image Products\Ascent Capture\3.0\" & strKey & "\User Panels\" & txtPanelName.Text
               ' CreateSubKey opens the key if it already exists, so saving the same panel name
               ' again overwrites its values rather than failing. The Save handler has already
               ' rejected an empty panel name.
               regKey = Registry.LocalMachine.CreateSubKey(strRegistryKey)

               ' Set the string values
               regKey.SetValue("DisplayName", txtDisplayName.Text)
               regKey.SetValue("ProgID", txtProgID.Text)

               ' Set the DWORD values
               If Not SetDWORDValue(regKey, "MinSizeX", txtMinSizeX.Text) Then
                   txtMinSizeX.Focus()
                   CreateKeys = False
                   Exit Function
               End If

               If Not SetDWORDValue(regKey, "MinSizeY", txtMinSizeY.Text) Then
                   txtMinSizeY.Focus()
                   CreateKeys = False
                   Exit Function
               End If

               If Not SetDWORDValue(regKey, "InitSizeX", txtInitSizeX.Text) Then
                   txtInitSizeX.Focus()
                   CreateKeys = False
                   Exit Function
               End If

               If Not SetDWORDValue(regKey, "InitSizeY", txtInitSizeY.Text) Then
                   txtInitSizeY.Focus()
                   CreateKeys = False
                   Exit Function
               End If

               SetDWORDValue(regKey, "Visible", Convert.ToString(chkVisible.CheckState))


               ' The full panel path is passed on, so menus land under "...\User Panels\<panel
               ' name>\Menus\<location>\...".
               AddMenus(strRegistryKey)
           Catch excep
               MsgBox("Error creating " & strKey & ". " & excep.Message)
               CreateKeys = False
               ' The message above is shown and then the exception is raised again. The Save
               ' handler's Catch then reports it a second time and stops the remaining modules.
               Throw
           Finally
               If regKey IsNot Nothing Then
                   regKey.Close()
               End If
           End Try

       End Function

       '   --------------------------------------------------------------------
       '   Function : DeleteKeys
       '   Input    : Application key name in the WRAP.REG file.
       '   Comments: Removes the OCX Panel keys from the WRAP.REG file
       '   --------------------------------------------------------------------
       Private Function DeleteKeys(ByRef strKey As String) As Boolean
           Dim strRegistryBranch As String
           Dim excep As System.Exception

           DeleteKeys = True
           Try
               strRegistryBranch = "Software\Galtarix Image Products\Ascent Capture\3.0\" & strKey & "\User Panels\" & txtPanelName.Text
               Registry.LocalMachine.DeleteSubKeyTree(strRegistryBranch)
           Catch excep
               MsgBox("Error deleting " & strKey & ". " & excep.Message)
               DeleteKeys = False
           End Try
       End Function

       '   --------------------------------------------------------------------
       '   Function : AddMenus
       '   Input    : Application key name
       '   Comments: Adds the 4 event based menus to the registry and the "MenuBar"
       '   --------------------------------------------------------------------
       Private Sub AddMenus(ByRef strAppKey As String)
           Dim regKey As RegistryKey = Nothing
           ' This flag is passed ByRef through all four AddMenu calls. The missing MenuBar text
           ' warning therefore appears only once, and the MenuBar key is written at most once.
           Dim bAddMenuBarText As Boolean
           Dim strMenuRegistry As String
           Dim excep As System.Exception

           'Needed to determine if the "MenuBar" text menu should be added
           bAddMenuBarText = False
           
           Try
               'Create the menu for the first event
               AddMenu(regKey, strAppKey, txtMenuText1, txtEventText1, cmbRuntimeMenu1, bAddMenuBarText)

               'Create the menu for the second event
               AddMenu(regKey, strAppKey, txtMenuText2, txtEventText2, cmbRuntimeMenu2, bAddMenuBarText)

               'Create the menu for the third event
               AddMenu(regKey, strAppKey, txtMenuText3, txtEventText3, cmbRuntimeMenu3, bAddMenuBarText)

               'Create the menu for the fourth event
               AddMenu(regKey, strAppKey, txtMenuText4, txtEventText4, cmbRuntimeMenu4, bAddMenuBarText)

               'If the menu bar text has been added add the text else skip
               If bAddMenuBarText And txtMenuBarMenu.Text <> "" Then
                   ' This is written only when some row used the MenuBar location and the MenuBar
                   ' box is not empty. A MenuBar row alone still gets its event subkey.
                   strMenuRegistry = strAppKey & "\Menus\MenuBar"
                   regKey = Registry.LocalMachine.CreateSubKey(strMenuRegistry)
                   ' Set the string values
                   regKey.SetValue("Text", txtMenuBarMenu.Text)
               End If
           Catch excep
               MsgBox("Error creating " & strAppKey & ". " & excep.Message)
               ' Raised again so CreateKeys and the Save handler also see the failure.
               Throw New Exception(excep.Message)
           Finally
               If regKey IsNot Nothing Then
                   regKey.Close()
               End If
           End Try
       End Sub

       '   --------------------------------------------------------------------
       '   Function : AddMenu
       '   Input    : Standard loading subroutine inputs
       '   Comments: Adds the passed in menus to the registry
       '   --------------------------------------------------------------------
       Private Sub AddMenu(ByVal regKey As RegistryKey, ByRef strAppKey As String, ByVal txtMenuText As System.Windows.Forms.TextBox, ByVal txtEventText As System.Windows.Forms.TextBox, ByVal cmbRuntimeMenu As System.Windows.Forms.ComboBox, ByRef bAddMenuBarText As Boolean)
           Dim strMenuRegistry As String

           'Make sure both event and menu name have been assigned
           If txtMenuText.Text <> "" And txtEventText.Text <> "" Then
               'If the menu is a menu bar try setting it to us
               If cmbRuntimeMenu.Text = "MenuBar" Then
                   'If the menu exists but MenuBar text hasn't been completed on the far
                   'right inform the user that it is incomplete.
                   If txtMenuBarMenu.Text = "" And Not bAddMenuBarText Then MsgBox("MenuBar text has not been filled in.")
                   'Set the add MenuBar text equal to true.
                   bAddMenuBarText = True
               End If
               'Add in the menu items to the registry
               strMenuRegistry = strAppKey & "\Menus\" & cmbRuntimeMenu.Text & "\" & txtEventText.Text
               ' The event text becomes a subkey name and the menu text becomes its Text value.
               ' For example, location "Batch" with event "OnSplit" gives
               ' "...\Menus\Batch\OnSplit". A row with only one of the two boxes filled writes
               ' nothing.
               regKey = Registry.LocalMachine.CreateSubKey(strMenuRegistry)
               Try
                   ' Set the string values
                   regKey.SetValue("Text", txtMenuText.Text)
               Finally
                   regKey.Close()
               End Try
           End If
       End Sub

       '   --------------------------------------------------------------------
       '   Function : SetDWORDValue
       '   Input    : Standard loading subroutine inputs
       '   Comments: Adds DWORD values to the registry.  DWord is needed to convert
       '             strings to integers
       '   --------------------------------------------------------------------
       Private Function SetDWORDValue(ByRef regKey As RegistryKey, ByRef strDWordKey As String, ByVal strDWordText As String) As Boolean
           Dim iDWordVal As Integer
           Dim excep As System.Exception

           SetDWORDValue = True
           Try
               ' An empty box removes any earlier value, so clearing a field on a later save
               ' drops that setting. The False argument makes a missing value harmless.
               If strDWordText = "" Then
                   regKey.DeleteValue(strDWordKey, False)
               Else
                   ' Convert.ToInt32 throws FormatException for text such as "12a" and
                   ' OverflowException past 2147483647. Both go to the Catch below and return
                   ' False. Zero is accepted, negatives are rejected, and "120" is stored as
                   ' REG_DWORD 120.
                   iDWordVal = Convert.ToInt32(strDWordText)
                   If iDWordVal < 0 Then
                       MsgBox(strDWordKey & " cannot be negative")
                       SetDWORDValue = False
                   Else
                       regKey.SetValue(strDWordKey, iDWordVal)
                   End If
               End If

           Catch excep
               MsgBox("Error setting " & strDWordKey & ". " & excep.Message)
               SetDWORDValue = False
           End Try
       End Function

       '----------------------------------------------------------------------
       ' Function : Enters on the text boxes highlight all the text
       ' Input    : Standard loading subroutine inputs
       ' Comments : These enters makes it easier for the user to change values
       ' Version  : 1.02.005
       '----------------------------------------------------------------------    
       Private Sub txtInitSizeX_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtInitSizeX.Enter
           ' Selecting everything on entry lets typed input replace the old value instead of
           ' appending to it.
           txtInitSizeX.SelectAll()
       End Sub

       Private Sub txtInitSizeY_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtInitSizeY.Enter
           txtInitSizeY.SelectAll()
       End Sub

       Private Sub txtMinSizeX_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMinSizeX.Enter
           txtMinSizeX.SelectAll()
       End Sub

       Private Sub txtMinSizeY_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMinSizeY.Enter
           txtMinSizeY.SelectAll()
       End Sub

       Private Sub txtEventText1_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEventText1.Enter
           txtEventText1.SelectAll()
       End Sub

       Private Sub txtEventText2_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEventText2.Enter
           txtEventText2.SelectAll()
       End Sub

       Private Sub txtEventText3_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEventText3.Enter
           txtEventText3.SelectAll()
       End Sub

       Private Sub txtEventText4_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtEventText4.Enter
           txtEventText4.SelectAll()
       End Sub

       Private Sub txtMenuText1_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMenuText1.Enter
           txtMenuText1.SelectAll()
       End Sub

       Private Sub txtMenuText2_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMenuText2.Enter
           txtMenuText2.SelectAll()
       End Sub

       Private Sub txtMenuText3_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMenuText3.Enter
           txtMenuText3.SelectAll()
       End Sub

       Private Sub txtMenuText4_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMenuText4.Enter
           txtMenuText4.SelectAll()
       End Sub

       '----------------------------------------------------------------------
       ' Function : Exits the program
       ' Input    : Standard loading subroutine inputs
       ' Comments : Exits the program
       ' Version  : 1.02.005
       '----------------------------------------------------------------------    
       Private Sub cmdExit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdExit.Click
           Me.Close()
       End Sub

       ''' <summary>
       ''' Windows Forms needs a single-threaded apartment for COM-based features such as the
       ''' clipboard and common dialogs.
       ''' </summary>
       <STAThread()> _
       Public Shared Sub Main()
           ' This must be called before the first form is created to take effect.
           System.Windows.Forms.Application.EnableVisualStyles()
           System.Windows.Forms.Application.Run(New PanelReg)
       End Sub
   End Class
