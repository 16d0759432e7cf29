Imports System.Runtime.Serialization
Imports System.Security.Permissions

Imports Galtarix.TAPCommon.TAPLib

''' <summary>
''' This exceptions is thrown when a target container could not be found.
''' </summary>
''' 
<Serializable()> _
Public Class ContainerNotFoundException
    Inherits TAPLibException

    ''' <summary>
    ''' Every constructor forwards straight to TAPLibException and this type adds no state, so
    ''' catch blocks tell it apart by type alone.
    ''' </summary>
    Public Sub New(ByVal strMessage As String)
        MyBase.New(strMessage)
    End Sub

    ''' <summary>
    ''' Item name and ID are passed on as given, without checks. Empty or Nothing values reach
    ''' the base unchanged.
    ''' </summary>
    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, Optional ByVal offendingItemID As String = Nothing)
        MyBase.New(strMessage, offendingItemName, offendingItemID)
    End Sub

    ''' <summary>
    ''' ToString is called on the Uri before the base constructor runs, so a Nothing Uri raises
    ''' a NullReferenceException instead of building this exception. Use the String overload
    ''' when no Uri is at hand.
    ''' </summary>
    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As Uri, Optional ByVal offendingItemID As String = Nothing)
        MyBase.New(strMessage, offendingItemName.ToString, offendingItemID)
    End Sub

    ''' <summary>
    ''' Wraps the lower-level failure so its stack trace and message stay reachable through
    ''' InnerException.
    ''' </summary>
    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception)
        MyBase.New(strMessage, innerException)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, Optional ByVal offendingItemID As String = Nothing)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID)
    End Sub

    ''' <summary>
    ''' This is the signature serialization looks for when rebuilding the exception, so it must
    ''' stay exactly this (SerializationInfo, StreamingContext) pair. It adds nothing to what
    ''' the base restores.
    ''' </summary>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class

''' <summary>
''' This exceptions is thrown when an exception occurs when destinating
''' to a container. Example of this is if you try to destinate to
''' a folder that does not exit on the target connection when creating
''' a folder is not allowed.
''' </summary>
''' 
<Serializable()> _
Public Class ConnectionTargetException
    Inherits TAPLibException

    ''' <summary>
    ''' The message-only form records no offending item. The item name and ID stay at whatever
    ''' the base constructor leaves them at.
    ''' </summary>
    Public Sub New(ByVal strMessage As String)
        MyBase.New(strMessage)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As Uri)
        ' When no ID is given, String.Empty is passed as the offending item ID rather than
        ' Nothing, so code that reads the ID sees an empty string. A Nothing Uri throws
        ' NullReferenceException at the ToString call before the base constructor runs.
        MyBase.New(strMessage, offendingItemName.ToString, String.Empty)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As Uri, Optional ByVal offendingItemID As String = Nothing)
        ' ToString on a Nothing Uri throws before this exception exists. Callers must pass a
        ' real Uri here.
        MyBase.New(strMessage, offendingItemName.ToString, offendingItemID)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception)
        MyBase.New(strMessage, innerException)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, Optional ByVal offendingItemID As String = Nothing)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As Uri, Optional ByVal offendingItemID As String = Nothing)
        ' Same rule as the other Uri overloads: the Uri must not be Nothing, because ToString
        ' is called while the base constructor's arguments are evaluated.
        MyBase.New(strMessage, innerException, offendingItemName.ToString, offendingItemID)
    End Sub

    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Rebuilding this exception from serialized data depends on this exact signature. It
        ' passes info straight to the base.
        MyBase.New(info, context)
    End Sub

End Class

''' <summary>
''' This exceptions is thrown from operations related to a content type.
''' </summary>
'''
<Serializable()> _
Public Class InvalidContentTypeException
    Inherits TAPLibException

    ''' <summary>
    ''' Forwards to TAPLibException and adds no state, so only the type marks a content type
    ''' problem.
    ''' </summary>
    Public Sub New(ByVal strMessage As String)
        MyBase.New(strMessage)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, ByVal offendingItemID As String)
        MyBase.New(strMessage, offendingItemName, offendingItemID)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception)
        MyBase.New(strMessage, innerException)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, ByVal offendingItemID As String)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID)
    End Sub

    ''' <summary>
    ''' Kept with this exact signature so serialization can rebuild the exception. It forwards
    ''' to the base unchanged.
    ''' </summary>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class

''' <summary>
''' This exceptions is thrown when a user has insufficient privileges to perform a given operation.
''' </summary>
'''
<Serializable()> _
Public Class AccessDeniedException
    Inherits TAPLibException

    ''' <summary>
    ''' Forwards to TAPLibException and adds no state, so catch blocks react to insufficient
    ''' privileges by type alone.
    ''' </summary>
    Public Sub New(ByVal strMessage As String)
        MyBase.New(strMessage)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, Optional ByVal offendingItemID As String = Nothing)
        MyBase.New(strMessage, offendingItemName, offendingItemID)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception)
        MyBase.New(strMessage, innerException)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, Optional ByVal offendingItemID As String = Nothing)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID)
    End Sub

    ''' <summary>
    ''' Kept with this exact signature so serialization can rebuild the exception. It forwards
    ''' to the base unchanged.
    ''' </summary>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class

''' <summary>
''' This exceptions is thrown when a lost connection is found
''' </summary>
''' 
<Serializable()> _
Public Class ConnectionLostExcepton
    Inherits TAPLibException

    ''' <summary>
    ''' Forwards to TAPLibException and adds no state. Code that catches this type by name must
    ''' use the spelling as written.
    ''' </summary>
    Public Sub New(ByVal strMessage As String)
        MyBase.New(strMessage)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, Optional ByVal offendingItemID As String = Nothing)
        MyBase.New(strMessage, offendingItemName, offendingItemID)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception)
        MyBase.New(strMessage, innerException)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, Optional ByVal offendingItemID As String = Nothing)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID)
    End Sub

    ''' <summary>
    ''' Kept with this exact signature so serialization can rebuild the exception. It forwards
    ''' to the base unchanged.
    ''' </summary>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class

''' <summary>
''' This exception should be thrown when an error occurs creating a folder.
''' </summary>
''' 
<Serializable()> _
Public Class CreateFolderException
    Inherits TAPLibException

    ''' <summary>
    ''' Holds the server's result XML for the failed folder creation. Only the two constructors
    ''' that take resultsNode set it, so it is often Nothing.
    ''' </summary>
    Private _resultsNode As System.Xml.XmlNode

    Public Sub New(ByVal strMessage As String)
        MyBase.New(strMessage)
    End Sub

    ''' <summary>
    ''' resultsNode may be Nothing, in which case Details shows only the base text.
    ''' </summary>
    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal resultsNode As System.Xml.XmlNode)
        MyBase.New(strMessage, offendingItemName, offendingItemID)
        _resultsNode = resultsNode
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception)
        MyBase.New(strMessage, innerException)
    End Sub

    ''' <summary>
    ''' The node is kept by reference, so later changes to the node or its document show up in
    ''' Details.
    ''' </summary>
    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal resultsNode As System.Xml.XmlNode)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID)
        _resultsNode = resultsNode
    End Sub

    ''' <summary>
    ''' Only the base state is restored here. _resultsNode is not set, so Details on a rebuilt
    ''' object returns the base text alone.
    ''' </summary>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Puts the result XML ahead of the base details, so the server's answer appears first when
    ''' the text is logged.
    ''' </summary>
    Public Overrides ReadOnly Property Details() As String
        Get
            ' This guard keeps OuterXml from being called on Nothing. Without it, building the
            ' error text would itself throw.
            If _resultsNode Is Nothing Then
                Return MyBase.Details
            Else
                ' OuterXml includes the node's own tags and all of its children. Example: a
                ' node <Result ID="1"/> gives "Results: <Result ID="1"/>", then CR LF, then
                ' the base details.
                Return "Results: " & _resultsNode.OuterXml & vbCrLf & MyBase.Details
            End If
        End Get
    End Property

End Class

''' <summary>
''' This exception should be thrown in the event of a destination error.
''' </summary>
'''
<Serializable()> _
Public Class DestinationException
    Inherits TAPLibException

    ''' <summary>
    ''' Forwards to TAPLibException and adds no state, so only the type marks a destination
    ''' error.
    ''' </summary>
    Public Sub New(ByVal strMessage As String)
        MyBase.New(strMessage)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, Optional ByVal offendingItemID As String = Nothing)
        MyBase.New(strMessage, offendingItemName, offendingItemID)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception)
        MyBase.New(strMessage, innerException)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, Optional ByVal offendingItemID As String = Nothing)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID)
    End Sub

    ''' <summary>
    ''' Kept with this exact signature so serialization can rebuild the exception. It forwards
    ''' to the base unchanged.
    ''' </summary>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class

''' <summary>
''' DocumentPartException objects are exceptions that are associated with a 
''' specific document or document part.    For example, the document could be 
''' blocked from being uploaded to SharePoint.  This exception will automatically
''' have details added for what document part was being processed when the exception
''' occurred.
''' </summary>
''' 
<Serializable()> _
Public Class DocumentPartException
    Inherits TAPLibException

    ' -1 for index specifies no document/document part was being processed
    Private _documentPartIndex As Integer = -1

    ''' <summary>
    ''' Creates a new DocumentPartException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal documentPartIndex As Integer)
        ' In VB, MyBase.New must be the first statement of a constructor. The -1 field
        ' initializer runs right after it, and the assignment below then overwrites that
        ' value.
        MyBase.New(strMessage)

        ' The index is stored as passed, with no range check. Any negative value, not just -1,
        ' is read as "no known part" through DocumentPartIndex.
        _documentPartIndex = documentPartIndex
    End Sub

    ''' <summary>
    ''' Creates a new DocumentPartException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="offendingItemName">Name of the item that caused the exception</param>
    ''' <param name="offendingItemID">ID of the item that caused the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal documentPartIndex As Integer)
        ' Same ordering as the message-only form: the base is built first, then the index
        ' replaces the -1 initializer.
        MyBase.New(strMessage, offendingItemName, offendingItemID)

        _documentPartIndex = documentPartIndex
    End Sub

    ''' <summary>
    ''' Creates a new DocumentPartException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="innerException">Exception object that is wrapped by this exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal documentPartIndex As Integer)
        ' The inner exception is wrapped first, and the part index is stored after the base
        ' constructor returns.
        MyBase.New(strMessage, innerException)

        _documentPartIndex = documentPartIndex
    End Sub

    ''' <summary>
    ''' Creates a new DocumentPartException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="innerException">Exception object that is wrapped by this exception</param>
    ''' <param name="offendingItemName">Name of the item that caused the exception</param>
    ''' <param name="offendingItemID">ID of the item that caused the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal documentPartIndex As Integer)
        ' All four values are recorded. The base takes the message, inner exception, name and
        ' ID, and this class keeps only the part index.
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID)

        _documentPartIndex = documentPartIndex
    End Sub

    ''' <summary>
    ''' Creates a new DocumentPartException object.
    ''' </summary>
    ''' <param name="info">This parameter provides a SerializationInfo object 
    ''' that contains the information required to serialize the new 
    ''' DocumentPartException object.</param>
    ''' <param name="context">This parameter provides a StreamingContext object 
    ''' that contains the source of the serialized stream associated with the
    ''' new DocumentPartException</param>
    ''' <exception cref="ArgumentNullException">The info parameter is a null
    ''' reference (Nothing in Visual Basic)</exception>
    ''' 
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' No part index is read from info here. An object built by this constructor therefore
        ' keeps the -1 initializer and reports no known document part.
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Returns the index of the document part that caused this exception or a
    ''' negative value if the document part isn't known.
    ''' </summary>
    ''' 
    Public ReadOnly Property DocumentPartIndex() As Integer
        Get
            ' Only negative values mean the part is unknown, and 0 is a real index. Callers
            ' must test for a value below zero, not for zero, before using this to pick a
            ' part.
            Return _documentPartIndex
        End Get
    End Property

End Class

''' <summary>
''' This exception should be thrown when a check in fails. 
''' </summary>
'''
<Serializable()> _
Public Class CheckinFailedException
    Inherits DocumentPartException

    ''' <summary>
    ''' Creates a new CheckinFailedException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal documentPartIndex As Integer)
        ' Every overload passes documentPartIndex unchanged to DocumentPartException, which
        ' stores it and exposes it as DocumentPartIndex. This type adds no fields.
        MyBase.New(strMessage, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates a new CheckinFailedException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="offendingItemName">Name of the item that caused the exception</param>
    ''' <param name="offendingItemID">ID of the item that caused the exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, offendingItemName, offendingItemID, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates a new CheckinFailedException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="innerException">Exception object that is wrapped by this exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, innerException, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates a new CheckinFailedException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="innerException">Exception object that is wrapped by this exception</param>
    ''' <param name="offendingItemName">Name of the item that caused the exception</param>
    ''' <param name="offendingItemID">ID of the item that caused the exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates a new CheckinFailedException object.
    ''' </summary>
    ''' <param name="info">This parameter provides a SerializationInfo object 
    ''' that contains the information required to serialize the new 
    ''' CheckinFailedException object.</param>
    ''' <param name="context">This parameter provides a StreamingContext object 
    ''' that contains the source of the serialized stream associated with the
    ''' new CheckinFailedException</param>
    ''' <exception cref="ArgumentNullException">The info parameter is a null
    ''' reference (Nothing in Visual Basic)</exception>
    ''' 
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Passing info through lets DocumentPartException and TAPLibException restore their
        ' own state in order.
        MyBase.New(info, context)
    End Sub

End Class

''' <summary>
''' This exception should be thrown when a check out fails. 
''' </summary>
''' 
<Serializable()> _
Public Class CheckoutFailedException
    Inherits DocumentPartException

    ''' <summary>
    ''' Creates a new CheckoutFailedException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal documentPartIndex As Integer)
        ' The index goes to DocumentPartException unchanged, so a negative value still means
        ' no known part.
        MyBase.New(strMessage, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates a new CheckoutFailedException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="offendingItemName">Name of the item that caused the exception</param>
    ''' <param name="offendingItemID">ID of the item that caused the exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, offendingItemName, offendingItemID, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates a new CheckoutFailedException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="innerException">Exception object that is wrapped by this exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, innerException, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates a new CheckoutFailedException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="innerException">Exception object that is wrapped by this exception</param>
    ''' <param name="offendingItemName">Name of the item that caused the exception</param>
    ''' <param name="offendingItemID">ID of the item that caused the exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates a new CheckoutFailedException object.
    ''' </summary>
    ''' <param name="info">This parameter provides a SerializationInfo object 
    ''' that contains the information required to serialize the new 
    ''' CheckoutFailedException object.</param>
    ''' <param name="context">This parameter provides a StreamingContext object 
    ''' that contains the source of the serialized stream associated with the
    ''' new CheckoutFailedException</param>
    ''' <exception cref="ArgumentNullException">The info parameter is a null
    ''' reference (Nothing in Visual Basic)</exception>
    ''' 
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Passing info through lets the base chain restore its state. No part index is read
        ' here either.
        MyBase.New(info, context)
    End Sub

End Class

''' <summary>
''' This exception should be thrown when the delete of a document fails.
''' </summary>
'''
<Serializable()> _
Public Class DeleteDocumentFailedException
    Inherits DocumentPartException

    ''' <summary>
    ''' Creates a new DeleteDocumentFailedException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal documentPartIndex As Integer)
        ' The index goes to DocumentPartException unchanged. This type adds no fields, so only
        ' the type marks a failed delete.
        MyBase.New(strMessage, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates a new DeleteDocumentFailedException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="offendingItemName">Name of the item that caused the exception</param>
    ''' <param name="offendingItemID">ID of the item that caused the exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, offendingItemName, offendingItemID, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates a new DeleteDocumentFailedException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="innerException">Exception object that is wrapped by this exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, innerException, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates a new DeleteDocumentFailedException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="innerException">Exception object that is wrapped by this exception</param>
    ''' <param name="offendingItemName">Name of the item that caused the exception</param>
    ''' <param name="offendingItemID">ID of the item that caused the exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates a new DeleteDocumentFailedException object.
    ''' </summary>
    ''' <param name="info">This parameter provides a SerializationInfo object 
    ''' that contains the information required to serialize the new 
    ''' DeleteDocumentFailedException object.</param>
    ''' <param name="context">This parameter provides a StreamingContext object 
    ''' that contains the source of the serialized stream associated with the
    ''' new DeleteDocumentFailedException</param>
    ''' <exception cref="ArgumentNullException">The info parameter is a null
    ''' reference (Nothing in Visual Basic)</exception>
    ''' 
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Passing info through lets the base chain restore its state.
        MyBase.New(info, context)
    End Sub

End Class

''' <summary>
''' This exception should be thrown if an document is locked preventing the document from
''' being updated. A file is locked if it is checked out. This exception will typically
''' be thrown if a user attempts to update (check in) a checked out document from an 
''' account other that that of who checked out the document or another site pack is 
''' currently checked out the document.
''' </summary>
'''
<Serializable()> _
Public Class DocumentLockedException
    Inherits DocumentPartException

    ''' <summary>
    ''' Creates a new DocumentLockedException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal documentPartIndex As Integer)
        ' The index goes to DocumentPartException unchanged. This type only marks the part as
        ' locked by a checkout.
        MyBase.New(strMessage, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates a new DocumentLockedException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="offendingItemName">Name of the item that caused the exception</param>
    ''' <param name="offendingItemID">ID of the item that caused the exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, offendingItemName, offendingItemID, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates a new DocumentLockedException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="innerException">Exception object that is wrapped by this exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, innerException, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates a new DocumentLockedException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="innerException">Exception object that is wrapped by this exception</param>
    ''' <param name="offendingItemName">Name of the item that caused the exception</param>
    ''' <param name="offendingItemID">ID of the item that caused the exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates a new DocumentLockedException object.
    ''' </summary>
    ''' <param name="info">This parameter provides a SerializationInfo object 
    ''' that contains the information required to serialize the new 
    ''' DocumentLockedException object.</param>
    ''' <param name="context">This parameter provides a StreamingContext object 
    ''' that contains the source of the serialized stream associated with the
    ''' new DocumentLockedException</param>
    ''' <exception cref="ArgumentNullException">The info parameter is a null
    ''' reference (Nothing in Visual Basic)</exception>
    ''' 
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Passing info through lets the base chain restore its state.
        MyBase.New(info, context)
    End Sub

End Class

''' <summary>
''' This exceptions is thrown when an item is blocked from being uploaded.  For example,
''' the item could be a .ASPX file and SharePoint prevents uploading files with the 
''' .ASPX extension.
''' </summary>
''' 
<Serializable()> _
Public Class FileBlockedException
    Inherits DocumentPartException

    ''' <summary>
    ''' Creates a FileBlockedException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal documentPartIndex As Integer)
        ' The index goes to DocumentPartException unchanged. It identifies which part was
        ' refused, so callers can report that part rather than the whole document.
        MyBase.New(strMessage, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates a FileBlockedException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="offendingItemName">Name of the item that caused the exception</param>
    ''' <param name="offendingItemID">ID of the item that caused the exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, offendingItemName, offendingItemID, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates a FileBlockedException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="innerException">Exception object that is wrapped by this exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, innerException, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates a FileBlockedException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="innerException">Exception object that is wrapped by this exception</param>
    ''' <param name="offendingItemName">Name of the item that caused the exception</param>
    ''' <param name="offendingItemID">ID of the item that caused the exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates a FileBlockedException object.
    ''' </summary>
    ''' <param name="info">This parameter provides a SerializationInfo object 
    ''' that contains the information required to serialize the new 
    ''' FileBlockedException object.</param>
    ''' <param name="context">This parameter provides a StreamingContext object 
    ''' that contains the source of the serialized stream associated with the
    ''' new FileBlockedException</param>
    ''' <exception cref="ArgumentNullException">The info parameter is a null
    ''' reference (Nothing in Visual Basic)</exception>
    ''' 
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Passing info through lets the base chain restore its state.
        MyBase.New(info, context)
    End Sub

End Class

''' <summary>
''' This exceptions is thrown when a file with a name that is too long is detected. 
''' </summary>
'''
<Serializable()> _
Public Class FilenameTooLongException
    Inherits DocumentPartException

    ''' <summary>
    ''' Creates a FilenameTooLongException
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal documentPartIndex As Integer)
        ' The index goes to DocumentPartException unchanged, and no length limit is checked or
        ' stored here. The message must carry any length details.
        MyBase.New(strMessage, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates a FilenameTooLongException
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="offendingItemName">Name of the item that caused the exception</param>
    ''' <param name="offendingItemID">ID of the item that caused the exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, offendingItemName, offendingItemID, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates a FilenameTooLongException
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="innerException">Exception object that is wrapped by this exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, innerException, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates a FilenameTooLongException
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="innerException">Exception object that is wrapped by this exception</param>
    ''' <param name="offendingItemName">Name of the item that caused the exception</param>
    ''' <param name="offendingItemID">ID of the item that caused the exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates a FilenameTooLongException
    ''' </summary>
    ''' <param name="info">This parameter provides a SerializationInfo object 
    ''' that contains the information required to serialize the new 
    ''' FilenameTooLongException object.</param>
    ''' <param name="context">This parameter provides a StreamingContext object 
    ''' that contains the source of the serialized stream associated with the
    ''' new FilenameTooLongException</param>
    ''' <exception cref="ArgumentNullException">The info parameter is a null
    ''' reference (Nothing in Visual Basic)</exception>
    ''' 
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Passing info through lets the base chain restore its state.
        MyBase.New(info, context)
    End Sub

End Class

''' <summary>
''' This exceptions is thrown when an invalid filename is detected.
''' </summary>
'''
<Serializable()> _
Public Class InvalidFilenameException
    Inherits DocumentPartException

    ''' <summary>
    ''' Creates an InvalidFilenameException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal documentPartIndex As Integer)
        ' The index goes to DocumentPartException unchanged. The offending name itself is kept
        ' only if passed as offendingItemName.
        MyBase.New(strMessage, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates an InvalidFilenameException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="offendingItemName">Name of the item that caused the exception</param>
    ''' <param name="offendingItemID">ID of the item that caused the exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, offendingItemName, offendingItemID, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates an InvalidFilenameException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="innerException">Exception object that is wrapped by this exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, innerException, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates an InvalidFilenameException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="innerException">Exception object that is wrapped by this exception</param>
    ''' <param name="offendingItemName">Name of the item that caused the exception</param>
    ''' <param name="offendingItemID">ID of the item that caused the exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates an InvalidFilenameException object.
    ''' </summary>
    ''' <param name="info">This parameter provides a SerializationInfo object 
    ''' that contains the information required to serialize the new 
    ''' InvalidFilenameException object.</param>
    ''' <param name="context">This parameter provides a StreamingContext object 
    ''' that contains the source of the serialized stream associated with the
    ''' new InvalidFilenameException</param>
    ''' <exception cref="ArgumentNullException">The info parameter is a null
    ''' reference (Nothing in Visual Basic)</exception>
    ''' 
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Passing info through lets the base chain restore its state.
        MyBase.New(info, context)
    End Sub

End Class

''' <summary>
''' This exceptions is thrown when an uncheck out fails.
''' </summary>
'''
<Serializable()> _
Public Class UncheckoutFailedException
    Inherits DocumentPartException

    ''' <summary>
    ''' Creates an UncheckoutFailedException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal documentPartIndex As Integer)
        ' The index goes to DocumentPartException unchanged, and this type adds no fields.
        MyBase.New(strMessage, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates an UncheckoutFailedException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="offendingItemName">Name of the item that caused the exception</param>
    ''' <param name="offendingItemID">ID of the item that caused the exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, offendingItemName, offendingItemID, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates an UncheckoutFailedException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="innerException">Exception object that is wrapped by this exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, innerException, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates an UncheckoutFailedException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="innerException">Exception object that is wrapped by this exception</param>
    ''' <param name="offendingItemName">Name of the item that caused the exception</param>
    ''' <param name="offendingItemID">ID of the item that caused the exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates an UncheckoutFailedException object.
    ''' </summary>
    ''' <param name="info">This parameter provides a SerializationInfo object 
    ''' that contains the information required to serialize the new 
    ''' UncheckoutFailedException object.</param>
    ''' <param name="context">This parameter provides a StreamingContext object 
    ''' that contains the source of the serialized stream associated with the
    ''' new UncheckoutFailedException</param>
    ''' <exception cref="ArgumentNullException">The info parameter is a null
    ''' reference (Nothing in Visual Basic)</exception>
    ''' 
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Passing info through lets the base chain restore its state.
        MyBase.New(info, context)
    End Sub

End Class

''' <summary>
''' If a document with no previous version is unchecked out this exception
''' should be thrown.
''' </summary>
'''
<Serializable()> _
Public Class UncheckoutNoPreviousVersionException
    Inherits DocumentPartException

    ''' <summary>
    ''' Creates an UncheckoutNoPreviousVersionException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal documentPartIndex As Integer)
        ' The index goes to DocumentPartException unchanged. The type alone separates this
        ' case from a general UncheckoutFailedException, because neither class inherits from
        ' the other.
        MyBase.New(strMessage, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates an UncheckoutNoPreviousVersionException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="offendingItemName">Name of the item that caused the exception</param>
    ''' <param name="offendingItemID">ID of the item that caused the exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, offendingItemName, offendingItemID, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates an UncheckoutNoPreviousVersionException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="innerException">Exception object that is wrapped by this exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, innerException, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates an UncheckoutNoPreviousVersionException object.
    ''' </summary>
    ''' <param name="strMessage">String containing the exception message</param>
    ''' <param name="innerException">Exception object that is wrapped by this exception</param>
    ''' <param name="offendingItemName">Name of the item that caused the exception</param>
    ''' <param name="offendingItemID">ID of the item that caused the exception</param>
    ''' <param name="documentPartIndex">The index of the file that causes the exception</param>
    ''' 
    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal documentPartIndex As Integer)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID, documentPartIndex)
    End Sub

    ''' <summary>
    ''' Creates an UncheckoutNoPreviousVersionException object.
    ''' </summary>
    ''' <param name="info">This parameter provides a SerializationInfo object 
    ''' that contains the information required to serialize the new 
    ''' UncheckoutNoPreviousVersionException object.</param>
    ''' <param name="context">This parameter provides a StreamingContext object 
    ''' that contains the source of the serialized stream associated with the
    ''' new UncheckoutNoPreviousVersionException</param>
    ''' <exception cref="ArgumentNullException">The info parameter is a null
    ''' reference (Nothing in Visual Basic)</exception>
    ''' 
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        ' Passing info through lets the base chain restore its state.
        MyBase.New(info, context)
    End Sub

End Class

''' <summary>
''' This exceptions is thrown when a field type is not supported.
''' </summary>
'''
<Serializable()> _
Public Class FieldTypeNotSupportedException
    Inherits TAPLibException

    ''' <summary>
    ''' Forwards to TAPLibException and adds no state. The unsupported field type is recorded
    ''' only if it is written into the message.
    ''' </summary>
    Public Sub New(ByVal strMessage As String)
        MyBase.New(strMessage)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, Optional ByVal offendingItemID As String = Nothing)
        MyBase.New(strMessage, offendingItemName, offendingItemID)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception)
        MyBase.New(strMessage, innerException)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, Optional ByVal offendingItemID As String = Nothing)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID)
    End Sub

    ''' <summary>
    ''' Kept with this exact signature so serialization can rebuild the exception. It forwards
    ''' to the base unchanged.
    ''' </summary>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class

''' <summary>
''' This exceptions is thrown when a folder that is being created already exists.
''' </summary>
'''
<Serializable()> _
Public Class FolderAlreadyExistsException
    Inherits TAPLibException

    ''' <summary>
    ''' Only a message can be supplied. This type records no item name, ID or inner exception,
    ''' so the message must name the folder.
    ''' </summary>
    Public Sub New(ByVal strMessage As String)
        MyBase.New(strMessage)
    End Sub

End Class

''' <summary>
''' This exceptions is thrown when a folder is created with an empty name. 
''' </summary>
'''
<Serializable()> _
Public Class FolderNameEmptyException
    Inherits TAPLibException

    ''' <summary>
    ''' Forwards to TAPLibException and adds no state. Since the name is empty, the item ID is
    ''' the useful identifier when one is passed.
    ''' </summary>
    Public Sub New(ByVal strMessage As String)
        MyBase.New(strMessage)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, Optional ByVal offendingItemID As String = Nothing)
        MyBase.New(strMessage, offendingItemName, offendingItemID)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception)
        MyBase.New(strMessage, innerException)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, Optional ByVal offendingItemID As String = Nothing)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID)
    End Sub

    ''' <summary>
    ''' Kept with this exact signature so serialization can rebuild the exception. It forwards
    ''' to the base unchanged.
    ''' </summary>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class

''' <summary>
''' This exceptions is thrown when a folder is created with name is too long. 
''' </summary>
'''
<Serializable()> _
Public Class FolderNameOrPathTooLongException
    Inherits TAPLibException

    ''' <summary>
    ''' Forwards to TAPLibException and adds no state, and no length limit is stored. The
    ''' message must carry the length details.
    ''' </summary>
    Public Sub New(ByVal strMessage As String)
        MyBase.New(strMessage)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, Optional ByVal offendingItemID As String = Nothing)
        MyBase.New(strMessage, offendingItemName, offendingItemID)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception)
        MyBase.New(strMessage, innerException)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, Optional ByVal offendingItemID As String = Nothing)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID)
    End Sub

    ''' <summary>
    ''' Kept with this exact signature so serialization can rebuild the exception. It forwards
    ''' to the base unchanged.
    ''' </summary>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class

''' <summary>
''' This exceptions is thrown when a folder is created with an invalid name. 
''' </summary>
'''
<Serializable()> _
Public Class InvalidFolderNameException
    Inherits TAPLibException

    ''' <summary>
    ''' Forwards to TAPLibException and adds no state. The rejected name is kept only if passed
    ''' as offendingItemName.
    ''' </summary>
    Public Sub New(ByVal strMessage As String)
        MyBase.New(strMessage)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, Optional ByVal offendingItemID As String = Nothing)
        MyBase.New(strMessage, offendingItemName, offendingItemID)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception)
        MyBase.New(strMessage, innerException)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, Optional ByVal offendingItemID As String = Nothing)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID)
    End Sub

    ''' <summary>
    ''' Kept with this exact signature so serialization can rebuild the exception. It forwards
    ''' to the base unchanged.
    ''' </summary>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class

''' <summary>
''' This exception should be thrown in the event of a metadata formatting mismatch.
''' </summary>
'''
<Serializable()> _
Public Class MetadataFormatException
    Inherits TAPLibException

    ''' <summary>
    ''' Set only by the two constructors that take a type. The message-only,
    ''' inner-exception-only and deserialization constructors leave it at the enum's zero value.
    ''' </summary>
    Private _type As ConnectorInterface.IBackendField.TypeEnum
    ''' <summary>
    ''' The raw value that failed to match the field's format. Only Details reads it, and only
    ''' for date/time fields.
    ''' </summary>
    Private _invalidData As String

    Public Sub New(ByVal strMessage As String)
        MyBase.New(strMessage)
    End Sub

    ''' <summary>
    ''' offendingItemName doubles as the SharePoint column name when Details builds its
    ''' date/time text. Pass the column name here, not the document name.
    ''' </summary>
    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal invalidData As String, ByVal type As ConnectorInterface.IBackendField.TypeEnum)
        MyBase.New(strMessage, offendingItemName, offendingItemID)
        _invalidData = invalidData
        _type = type
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception)
        MyBase.New(strMessage, innerException)
    End Sub

    ''' <summary>
    ''' Same as the overload above, with the original failure kept as the inner exception. Both
    ''' extra values are stored after the base is built, because MyBase.New must come first.
    ''' </summary>
    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal invalidData As String, ByVal type As ConnectorInterface.IBackendField.TypeEnum)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID)
        _invalidData = invalidData
        _type = type
    End Sub

    ''' <summary>
    ''' Only the base state is restored here. _type and _invalidData keep their defaults, so
    ''' Details on a rebuilt object depends on the enum's zero value.
    ''' </summary>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Overrides ReadOnly Property Details() As String
        Get
            ' Only date/time mismatches get the extra explanatory line, and every other field
            ' type falls back to the base details unchanged. If _type was never set by a
            ' constructor, it holds the enum's zero value.
            If _type = ConnectorInterface.IBackendField.TypeEnum.typeDateTime Then
                ' Chr(&H22) is the double-quote character, used here to wrap the column name.
                ' Example: _invalidData "abc" with OffendingItemName "Due" gives: Invalid
                ' date/time data (abc) is linked to SharePoint column "Due". That line is
                ' followed by CR LF and then the base details. A Nothing _invalidData joins
                ' with & as an empty string, which gives "()".
                Return "Invalid date/time data (" & _invalidData & ") is linked to SharePoint column " & Chr(&H22) & OffendingItemName & Chr(&H22) & "." & vbCrLf & MyBase.Details
            Else
                Return MyBase.Details
            End If
        End Get
    End Property

    ''' <summary>
    ''' Lets a catch block see which field type the data was meant for without parsing the
    ''' message text. It returns the enum's zero value when no type was supplied.
    ''' </summary>
    Public ReadOnly Property TargetDataType() As ConnectorInterface.IBackendField.TypeEnum
        Get
            Return _type
        End Get
    End Property


End Class

''' <summary>
''' This exception should be thrown in the event of missing requried metadata.
''' </summary>
''' 
<Serializable()> _
Public Class RequiredMetadataMissingException
    Inherits TAPLibException

    ''' <summary>
    ''' Forwards to TAPLibException and adds no state. The missing field is named only through
    ''' offendingItemName or the message.
    ''' </summary>
    Public Sub New(ByVal strMessage As String)
        MyBase.New(strMessage)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, Optional ByVal offendingItemID As String = Nothing)
        MyBase.New(strMessage, offendingItemName, offendingItemID)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception)
        MyBase.New(strMessage, innerException)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, Optional ByVal offendingItemID As String = Nothing)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID)
    End Sub

    ''' <summary>
    ''' Kept with this exact signature so serialization can rebuild the exception. It forwards
    ''' to the base unchanged.
    ''' </summary>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class

''' <summary>
''' This exception should be thrown in the event of an upload error.
''' </summary>
'''
<Serializable()> _
Public Class UploadException
    Inherits TAPLibException

    ''' <summary>
    ''' Holds the server's result XML for the failed upload. Only the two constructors that take
    ''' resultsNode set it, so it may be Nothing.
    ''' </summary>
    Private _resultsNode As System.Xml.XmlNode

    Public Sub New(ByVal strMessage As String)
        MyBase.New(strMessage)
    End Sub

    ''' <summary>
    ''' resultsNode may be Nothing, in which case Details falls back to the base text alone.
    ''' </summary>
    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal resultsNode As System.Xml.XmlNode)
        MyBase.New(strMessage, offendingItemName, offendingItemID)
        _resultsNode = resultsNode
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception)
        MyBase.New(strMessage, innerException)
    End Sub

    ''' <summary>
    ''' The node is kept by reference, so later changes to it show up in Details.
    ''' </summary>
    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, ByVal offendingItemID As String, ByVal resultsNode As System.Xml.XmlNode)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID)
        _resultsNode = resultsNode
    End Sub

    ''' <summary>
    ''' Only the base state is restored here. _resultsNode is not set, so Details on a rebuilt
    ''' object returns the base text alone.
    ''' </summary>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    ''' <summary>
    ''' Puts the upload result XML ahead of the base details, so the server's answer is the
    ''' first thing logged.
    ''' </summary>
    Public Overrides ReadOnly Property Details() As String
        Get
            ' This guard keeps OuterXml from being called on Nothing. Without it, reading
            ' Details would throw.
            If _resultsNode Is Nothing Then
                Return MyBase.Details
            Else
                ' Example: a node <Result ID="1"/> gives "Results: <Result ID="1"/>", then CR
                ' LF, then the base details. OuterXml carries the full element with its
                ' children.
                Return "Results: " & _resultsNode.OuterXml & vbCrLf & MyBase.Details
            End If
        End Get
    End Property

End Class


''' <summary>
''' This Exception should be thrown in the event of a timeout during document
''' upload.
''' </summary>
''' 
<Serializable()> _
Public Class UploadTimeoutException
    Inherits TAPLibException

    ''' <summary>
    ''' Forwards to TAPLibException and adds no state. No timeout length is recorded, so the
    ''' message must carry it.
    ''' </summary>
    Public Sub New(ByVal strMessage As String)
        MyBase.New(strMessage)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, Optional ByVal offendingItemID As String = Nothing)
        MyBase.New(strMessage, offendingItemName, offendingItemID)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception)
        MyBase.New(strMessage, innerException)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, Optional ByVal offendingItemID As String = Nothing)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID)
    End Sub

    ''' <summary>
    ''' Kept with this exact signature so serialization can rebuild the exception. It forwards
    ''' to the base unchanged.
    ''' </summary>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class

''' <summary>
''' This exceptions is thrown when a unauthorized user is detected.
''' </summary>
''' 
<Serializable()> _
Public Class UnauthorizedException
    Inherits TAPLibException

    ''' <summary>
    ''' Forwards to TAPLibException and adds no state. It is a separate type from
    ''' AccessDeniedException, and neither inherits from the other, so each needs its own catch.
    ''' </summary>
    Public Sub New(ByVal strMessage As String)
        MyBase.New(strMessage)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal offendingItemName As String, Optional ByVal offendingItemID As String = Nothing)
        MyBase.New(strMessage, offendingItemName, offendingItemID)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception)
        MyBase.New(strMessage, innerException)
    End Sub

    Public Sub New(ByVal strMessage As String, ByVal innerException As Exception, ByVal offendingItemName As String, Optional ByVal offendingItemID As String = Nothing)
        MyBase.New(strMessage, innerException, offendingItemName, offendingItemID)
    End Sub

    ''' <summary>
    ''' Kept with this exact signature so serialization can rebuild the exception. It forwards
    ''' to the base unchanged.
    ''' </summary>
    Public Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

End Class
