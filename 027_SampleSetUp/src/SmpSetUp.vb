Option Strict Off
Option Explicit On

Imports Galtarix.SDK.CaptureInfo

<System.Runtime.InteropServices.ProgId("SmpSetUp_NET.SmpSetUp")> Partial Public Class SmpSetUp

	''' <summary>
	''' The UI language is set before InitializeComponent because ApplyResources there loads control
	''' texts and layout for the thread's current UI culture; swapping the two would build the
	''' controls with whatever culture the thread had before.
	''' </summary>
	Public Sub New()
		MyBase.New()

        'Set thread UI language
        CaptureInfo.SetThreadUILanguage(System.Threading.Thread.CurrentThread)

		' This call is required by the Windows Form Designer.
		InitializeComponent()
	End Sub

	'-- Galtarix Capture Application object
	Private m_oApp As Galtarix.AscentCaptureAdminMod.AdminApplication

	''' <summary>
	''' The host must set this before any refresh button is pressed. While it is Nothing, every
	''' handler fails on its first access to m_oApp and only shows the message box.
	''' </summary>
	Public WriteOnly Property Application() As Galtarix.AscentCaptureAdminMod.AdminApplication
		Set(ByVal Value As Galtarix.AscentCaptureAdminMod.AdminApplication)
			'-- Set a reference to the Capture Application
			' object
			Try
				m_oApp = Value
			Catch ex As Exception
				'-- Invoke a generic error handler
				MsgBox("Application error")
			End Try
		End Set
	End Property
	
	' PURPOSE: This function is called when the Refresh
	'     Batch Class List button is pressed. It iterates
	'     through the BatchClasses collection and displays
	'     the name of each BatchClass object.
	'
	' INPUTS:  eventSender - The sender of the event.
	'          eventArgs - The <see cref="EventArgs" /> instance containing the event data.
	'
	' RETURNS: no explicit return values
    Private Sub cmdRefreshBatchClasses_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRefreshBatchClasses.Click
        
		' Both references are declared outside the Try and start as Nothing so the Finally block
		' can tell which of them was actually obtained.
		Dim oBatchClasses As Galtarix.AscentCaptureAdminMod.BatchClasses = Nothing
		Dim oBatchClass As Galtarix.AscentCaptureAdminMod.BatchClass = Nothing
		
		' The text box is cleared before the collection is read, so a failure partway through
		' leaves the names read so far rather than an older list.
		Try
			
			'-- Clear any text for batch class property
			txtBatchClasses.Text = ""
			
			'-- Get the BatchClasses collection from the 
			' Capture Application object
			oBatchClasses = m_oApp.BatchClasses
			
			' Each name is followed by vbCrLf, so a filled list ends with an empty line, and an
			' empty collection leaves the box blank.
			For Each oBatchClass In oBatchClasses
				
				txtBatchClasses.Text = txtBatchClasses.Text & oBatchClass.Name & vbCrLf
				
				' Each item is released and set to Nothing inside the loop, so once an iteration
				' completes the Finally block sees Nothing and does not release that item a second
				' time.
				If System.Runtime.InteropServices.Marshal.IsComObject(oBatchClass) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oBatchClass)
				oBatchClass = Nothing
				
			Next oBatchClass
		Catch ex As Exception
			HandleException(ex)
		Finally
			'-- Release the reference to the BatchClass 
			' collection
			If Not oBatchClass Is Nothing Then
				' This is reached only when an exception struck between fetching an item and
				' releasing it, for instance while reading its Name.
				If System.Runtime.InteropServices.Marshal.IsComObject(oBatchClass) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oBatchClass)
				oBatchClass = Nothing
			End If
			
			'-- Release the reference to the Capture 
			' Application object
			If Not oBatchClasses Is Nothing Then
				' Only the collection is released; m_oApp stays referenced, so later clicks can
				' fetch the collection again.
				If System.Runtime.InteropServices.Marshal.IsComObject(oBatchClasses) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oBatchClasses)
				oBatchClasses = Nothing
			End If
		End Try
		
	End Sub

	' PURPOSE: This function is called when the Refresh
	'     Document Class List button is pressed. It iterates
	'     through the DocumentClasses collection and displays
	'     the name of each DocumentClass object.
	'
	' INPUTS:  eventSender - The sender of the event.
	'          eventArgs - The <see cref="EventArgs" /> instance containing the event data.
	'
	' RETURNS: no explicit return values
	Private Sub cmdRefreshDocumentClasses_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRefreshDocumentClasses.Click
        
		Dim oDocumentClasses As Galtarix.AscentCaptureAdminMod.DocumentClasses = Nothing
		Dim oDocumentClass As Galtarix.AscentCaptureAdminMod.DocumentClass = Nothing
		
		Try
			
			'-- Clear any text for document class property
			txtDocumentClasses.Text = ""
			
			'-- Get the DocumentClasses collection from the 
			' Capture Application object
			oDocumentClasses = m_oApp.DocumentClasses
			
			'-- Iterate through the collection and get the
			' name of each document class. NOTE: You could
			' have also used the Count property and index
			' the collection
			For Each oDocumentClass In oDocumentClasses
				
				'-- Display the name for each document classes
				txtDocumentClasses.Text = txtDocumentClasses.Text & oDocumentClass.Name & vbCrLf
				
				'-- Release the reference to the DocumentClass
				' object
				If System.Runtime.InteropServices.Marshal.IsComObject(oDocumentClass) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oDocumentClass)
				' Setting Nothing here keeps the Finally block from releasing the same document
				' class twice.
				oDocumentClass = Nothing
				
			Next oDocumentClass
		Catch ex As Exception
			HandleException(ex)
		Finally
			'-- Release the reference to the document class 
			' object and collection
			If Not oDocumentClass Is Nothing Then
				If System.Runtime.InteropServices.Marshal.IsComObject(oDocumentClass) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oDocumentClass)
				oDocumentClass = Nothing
			End If
			
			'-- Release the reference to the Capture 
			' Application object
			If Not oDocumentClasses Is Nothing Then
				If System.Runtime.InteropServices.Marshal.IsComObject(oDocumentClasses) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oDocumentClasses)
				oDocumentClasses = Nothing
			End If
			
		End Try
		
	End Sub

	' PURPOSE: This function is called when the Refresh
	'     Field Types button is pressed. It iterates through
	'     the Fields collection and displays the name of
	'     each FieldType object.
	'
	' INPUTS:  eventSender - The sender of the event.
	'          eventArgs - The <see cref="EventArgs" /> instance containing the event data.
	'
	' RETURNS: no explicit return values
	Private Sub cmdRefreshFieldTypes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRefreshFieldTypes.Click
        
		Dim oFieldTypes As Galtarix.AscentCaptureAdminMod.FieldTypes = Nothing
		Dim oFieldType As Galtarix.AscentCaptureAdminMod.FieldType = Nothing
		
		Try
			
			'-- Clear any text for Field property
			txtFieldTypes.Text = ""
			
			'-- Get the FieldTypes collection from the
			' Capture Application object
			oFieldTypes = m_oApp.FieldTypes
			
			'-- Iterate through the collection and obtain
			' the names of each FieldType object. NOTE: we
			' could have also used the Count property to
			' iterate through the collection.
			For Each oFieldType In oFieldTypes
				
				'-- Obtain the name for each FieldType object
				txtFieldTypes.Text = txtFieldTypes.Text & oFieldType.Name & vbCrLf
				
				'-- Release the reference to the FieldType
				' object
				If System.Runtime.InteropServices.Marshal.IsComObject(oFieldType) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oFieldType)
				' Setting Nothing here keeps the Finally block from releasing the same field type
				' twice.
				oFieldType = Nothing
				
			Next oFieldType
		Catch ex As Exception
			HandleException(ex)
		Finally
			'-- Release the reference to the FieldType collection
			'   and object
			If Not oFieldType Is Nothing Then
				If System.Runtime.InteropServices.Marshal.IsComObject(oFieldType) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oFieldType)
				oFieldType = Nothing
			End If
			
			'-- Release the reference to the Capture Application
			' object
			If Not oFieldTypes Is Nothing Then
				If System.Runtime.InteropServices.Marshal.IsComObject(oFieldTypes) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oFieldTypes)
				oFieldTypes = Nothing
			End If
		End Try
		
	End Sub

	' PURPOSE: This function is called when the Refresh
	'     Folder Class List button is pressed. It iterates
	'     through the FolderClasses collection and displays
	'     the name of each FolderClass object.
	'
	' INPUTS:  eventSender - The sender of the event.
	'          eventArgs - The <see cref="EventArgs" /> instance containing the event data.
	'
	' RETURNS: No explicit return value
    Private Sub cmdRefreshFolderClasses_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdRefreshFolderClasses.Click

		Dim oFolderClasses As Galtarix.AscentCaptureAdminMod.FolderClasses = Nothing
		Dim oFolderClass As Galtarix.AscentCaptureAdminMod.FolderClass = Nothing
		
		Try
			
			'-- Clear any text for Folder Class property
			txtFolderClasses.Text = ""
			
			'-- Get the FolderClasses collection from the
			' Capture Application object
			oFolderClasses = m_oApp.FolderClasses
			
			For Each oFolderClass In oFolderClasses
				
				txtFolderClasses.Text = txtFolderClasses.Text & oFolderClass.Name & vbCrLf
				
				'-- Release the reference to the FolderClass
				' object
				If System.Runtime.InteropServices.Marshal.IsComObject(oFolderClass) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oFolderClass)
				oFolderClass = Nothing
				
			Next oFolderClass
		Catch ex As Exception
			HandleException(ex)
		Finally
			'-- Release the reference to the FolderClasses 
			' collection
			If Not oFolderClass Is Nothing Then
				If System.Runtime.InteropServices.Marshal.IsComObject(oFolderClass) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oFolderClass)
				oFolderClass = Nothing
			End If
			
			'-- Release the reference to the Capture Application
			' object
			If Not oFolderClasses Is Nothing Then
				If System.Runtime.InteropServices.Marshal.IsComObject(oFolderClasses) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oFolderClasses)
				oFolderClasses = Nothing
			End If
		End Try
		
	End Sub

	' PURPOSE: A common exception handler that displays exceptions to the user.
	'
	' INPUTS: ex - The exception to handle.
	'
	' RETURNS: no explicit return values
	Private Sub HandleException(ByVal ex As System.Exception)
		
		' Only the message is shown and the exception is not rethrown, so every click handler
		' returns normally after a failure.
		MsgBox(ex.Message)
		
	End Sub

	''' <summary>
	''' This follows the same order as the other lists: clear the box, read the collection, release
	''' each user as it is listed, then release the collection.
	''' </summary>
	Private Sub cmdRefreshUsers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefreshUsers.Click
		
		Dim oUsers As Galtarix.AscentCaptureAdminMod.Users = Nothing
		Dim oUser As Galtarix.AscentCaptureAdminMod.User = Nothing
		
		Try
			
			txtUsers.Text = ""
			
			oUsers = m_oApp.Users
			For Each oUser In oUsers
				txtUsers.Text = txtUsers.Text & oUser.Name & vbCrLf
				If System.Runtime.InteropServices.Marshal.IsComObject(oUser) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oUser)
				oUser = Nothing
			Next oUser
		Catch ex As Exception
			HandleException(ex)
		Finally
			If Not oUser Is Nothing Then
				If System.Runtime.InteropServices.Marshal.IsComObject(oUser) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oUser)
				oUser = Nothing
			End If
			If Not oUsers Is Nothing Then
				If System.Runtime.InteropServices.Marshal.IsComObject(oUsers) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oUsers)
				oUsers = Nothing
			End If
		End Try
		
	End Sub
	
	''' <summary>
	''' This follows the same order as the users list, with each group released as soon as its name
	''' has been added.
	''' </summary>
	Private Sub cmdRefreshGroups_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefreshGroups.Click
		
		Dim oGroups As Galtarix.AscentCaptureAdminMod.Groups = Nothing
		Dim oGroup As Galtarix.AscentCaptureAdminMod.Group = Nothing
		
		Try
			
			txtGroups.Text = ""
			
			oGroups = m_oApp.Groups
			For Each oGroup In oGroups
				txtGroups.Text = txtGroups.Text & oGroup.Name & vbCrLf
				If System.Runtime.InteropServices.Marshal.IsComObject(oGroup) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oGroup)
				oGroup = Nothing
			Next oGroup
		Catch ex As Exception
			HandleException(ex)
		Finally
			If Not oGroup Is Nothing Then
				If System.Runtime.InteropServices.Marshal.IsComObject(oGroup) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oGroup)
				oGroup = Nothing
			End If
			If Not oGroups Is Nothing Then
				If System.Runtime.InteropServices.Marshal.IsComObject(oGroups) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oGroups)
				oGroups = Nothing
			End If
		End Try
		
	End Sub
	
	Private Sub cmdRefreshRemoteSites_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRefreshRemoteSites.Click
		
		Dim oRemoteSites As Galtarix.AscentCaptureAdminMod.RemoteSites = Nothing
		Dim oRemoteSite As Galtarix.AscentCaptureAdminMod.RemoteSite = Nothing
		
		Try
			
			txtRemoteSites.Text = ""
			
			oRemoteSites = m_oApp.RemoteSites
			For Each oRemoteSite In oRemoteSites
				' Each line has the form "Name (GUID)". For example, a site named North gives
				' "North (" followed by its GUID and ")".
				txtRemoteSites.Text = txtRemoteSites.Text & String.Format("{0} ({1})", oRemoteSite.Name, oRemoteSite.GUID) & vbCrLf
				
				If System.Runtime.InteropServices.Marshal.IsComObject(oRemoteSite) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oRemoteSite)
				oRemoteSite = Nothing
			Next oRemoteSite
		Catch ex As Exception
			HandleException(ex)
		Finally
			If Not oRemoteSite Is Nothing Then
				If System.Runtime.InteropServices.Marshal.IsComObject(oRemoteSite) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oRemoteSite)
				oRemoteSite = Nothing
			End If
			If Not oRemoteSites Is Nothing Then
				If System.Runtime.InteropServices.Marshal.IsComObject(oRemoteSites) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(oRemoteSites)
				oRemoteSites = Nothing
			End If
		End Try
		
	End Sub

End Class
