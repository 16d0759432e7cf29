''' <summary>
''' Shows help and reads a service pack string through a COM help object that is created anew for
''' each use and released afterwards. Show passes the running assembly's file path and a context id;
''' Show releases the object only when it is a COM wrapper, while ServicePack releases it
''' unconditionally.
''' </summary>
Module Help
    Sub Show(ByVal contextId As Integer)
        Dim objHelpFinder As Galtarix.KHelpFinder.KChmHlp = New Galtarix.KHelpFinder.KChmHlpClass
        objHelpFinder.ShowHelp(System.Reflection.Assembly.GetExecutingAssembly.Location, contextId)
        If System.Runtime.InteropServices.Marshal.IsComObject(objHelpFinder) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(objHelpFinder)
    End Sub

    ReadOnly Property ServicePack() As String
        Get
            Dim objHelpFinder As Galtarix.KHelpFinder.KChmHlp = New Galtarix.KHelpFinder.KChmHlpClass
            Dim strServicePack As String = objHelpFinder.ServicePack
            System.Runtime.InteropServices.Marshal.FinalReleaseComObject(objHelpFinder)
            Return strServicePack
        End Get
    End Property
End Module
