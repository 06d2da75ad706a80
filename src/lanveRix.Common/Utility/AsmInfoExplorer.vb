Imports System.IO

Namespace Utility
    Public Class AsmInfoExplorer
        Private Const DNAME_DEFAULT As String = "DOMAIN"
        ''' <summary>
        ''' Temporary domain created by CreateAssemblyLoaderInstanse for the path constructor;
        ''' Unload unloads it if it was created.
        ''' </summary>
        Private m_ap As AppDomain
        Private m_Title As String
        Private m_Copyright As String
        Private m_Description As String
        Private m_Company As String
        Private m_Product As String
        Private m_Version As Version
        ''' <summary>
        ''' Maps a referenced assembly's simple name to its version string; only FillAsmInfo fills
        ''' it, so it stays empty after the path constructor.
        ''' </summary>
        Private m_refAsms As New Dictionary(Of String, String)

        Public ReadOnly Property Title() As String
            Get
                Return m_Title
            End Get
        End Property

        Public ReadOnly Property Copyright() As String
            Get
                Return m_Copyright
            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                Return m_Description
            End Get
        End Property

        Public ReadOnly Property Company() As String
            Get
                Return m_Company
            End Get
        End Property

        Public ReadOnly Property Product() As String
            Get
                Return m_Product
            End Get
        End Property

        Public ReadOnly Property Version() As Version
            Get
                Return m_Version
            End Get
        End Property

        Public ReadOnly Property DisplayVersion() As String
            Get
                If m_Version Is Nothing Then Return Nothing
                ' Drops the revision: version 2.5.1234.7 is displayed as "2.5.1234".
                Return m_Version.Major & "." & m_Version.Minor & "." & m_Version.Build
            End Get
        End Property

        Public ReadOnly Property ReferenceAssemblies() As Dictionary(Of String, String)
            Get
                Return m_refAsms
            End Get
        End Property

        Public Sub New(ByVal asm As System.Reflection.Assembly)
            FillAsmInfo(asm)
        End Sub

        Public Sub New(ByVal sender As Object)
            ' Uses the assembly that defines the runtime type of sender, not the caller's
            ' assembly.
            FillAsmInfo(sender.GetType().Assembly)
        End Sub

        Public Sub New(ByVal Path As String)
            ' A missing file throws FileNotFoundException before any domain is created. Once the
            ' file exists, any failure while creating the loader or loading the file is caught and
            ' leaves the properties Nothing.
            If File.Exists(Path) Then
                Try
                    ' Returns Nothing when creation fails, in which case the next call raises and
                    ' lands in the Catch below.
                    Dim AsmLoader As AssemblyLoader = CreateAssemblyLoaderInstanse()
                    AsmLoader.LoadAssemblyFile(Path)
                    m_Title = AsmLoader.Title
                    m_Copyright = AsmLoader.Copyright
                    m_Description = AsmLoader.Description
                    m_Company = AsmLoader.Company
                    m_Product = AsmLoader.Product
                    m_Version = AsmLoader.Version
                Catch exp As Exception

                Finally

                    ' Runs on success and failure alike, so the resolve handler is removed and the
                    ' temporary domain is unloaded after the values have been copied.
                    Unload()
                End Try
            Else
                Throw New IO.FileNotFoundException()
            End If
        End Sub

        Private Function TimeStamp() As String
            Return Now().Year & Now().Month & Now.Date & Now.Hour & Now.Minute & Now.Second & Now.Minute
        End Function

        Private Function OnResolveEventHandler(ByVal sender As Object, ByVal args As ResolveEventArgs) As Reflection.Assembly
            Dim asm As Reflection.Assembly = Nothing
            ' Only a request for this executing assembly's full name is answered, by loading it
            ' from its own file location; any other name returns Nothing and is left to the
            ' runtime.
            If args.Name = Reflection.Assembly.GetExecutingAssembly().FullName Then
                asm = System.Reflection.Assembly.LoadFrom(Reflection.Assembly.GetExecutingAssembly().Location)
            End If
            Return asm
        End Function

        Private Function CreateAssemblyLoaderInstanse(Optional ByVal DomainName As String = "") As AssemblyLoader
            Dim loader As AssemblyLoader
            Try
                ' An empty or blank name gets the default prefix plus a time-based suffix.
                If DomainName.Trim() = "" Then
                    DomainName = DNAME_DEFAULT & TimeStamp()
                End If
                ' The handler is attached before the loader is created in the new domain; Unload
                ' removes it again.
                AddHandler AppDomain.CurrentDomain.AssemblyResolve, New ResolveEventHandler(AddressOf OnResolveEventHandler)
                m_ap = AppDomain.CreateDomain(DomainName)
                Dim obj As System.Runtime.Remoting.ObjectHandle
                ' Creates the AssemblyLoader inside the new domain from this assembly's own file;
                ' Unwrap yields a proxy because the class derives from MarshalByRefObject.
                obj = m_ap.CreateInstanceFrom(Reflection.Assembly.GetExecutingAssembly.Location, GetType(AssemblyLoader).FullName)
                loader = CType(obj.Unwrap, AssemblyLoader)

            Catch exp As Exception
                ' On any failure the caller receives Nothing, while m_ap and the handler may
                ' already be set and are cleaned up by Unload.
                loader = Nothing
            End Try
            Return loader
        End Function

        Private Sub Unload()
            RemoveHandler AppDomain.CurrentDomain.AssemblyResolve, New ResolveEventHandler(AddressOf OnResolveEventHandler)
            ' m_ap stays Nothing when domain creation failed, so only a created domain is
            ' unloaded.
            If Not m_ap Is Nothing Then AppDomain.Unload(m_ap)
        End Sub

        Private Sub FillAsmInfo(ByVal asm As System.Reflection.Assembly)
            If Not asm Is Nothing Then
                ' Passing True includes inherited attributes; when an attribute type appears more
                ' than once, the last one seen wins.
                Dim cAttributes() As Object = asm.GetCustomAttributes(True)
                m_Version = asm.GetName.Version
                Dim attribute As Object
                For Each attribute In cAttributes
                    If TypeOf attribute Is System.Reflection.AssemblyTitleAttribute Then
                        ' attribute is typed Object, so this property access is late-bound and
                        ' relies on the TypeOf check above.
                        m_Title = CStr(attribute.Title)
                    ElseIf TypeOf attribute Is System.Reflection.AssemblyDescriptionAttribute Then
                        m_Description = CStr(attribute.Description)
                    ElseIf TypeOf attribute Is System.Reflection.AssemblyCopyrightAttribute Then
                        m_Copyright = CStr(attribute.Copyright)
                    ElseIf TypeOf attribute Is System.Reflection.AssemblyCompanyAttribute Then
                        m_Company = CStr(attribute.Company)
                    ElseIf TypeOf attribute Is System.Reflection.AssemblyProductAttribute Then
                        m_Product = CStr(attribute.Product)
                    End If
                Next
                Dim anRefAsms() As System.Reflection.AssemblyName = asm.GetReferencedAssemblies()
                Dim refAsm As System.Reflection.AssemblyName
                For Each refAsm In anRefAsms
                    ' Keys are simple names, so a second reference with the same name keeps the
                    ' version recorded first.
                    If Not m_refAsms.ContainsKey(refAsm.Name) Then
                        m_refAsms.Add(refAsm.Name, refAsm.Version.ToString())
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Runs inside the temporary domain: the inspected assembly is loaded there, and the caller
        ''' reads the results through the proxy's properties.
        ''' </summary>
        Private NotInheritable Class AssemblyLoader
            Inherits MarshalByRefObject
            Private m_Asm As System.Reflection.Assembly
            Private m_Title As String
            Private m_Copyright As String
            Private m_Description As String
            Private m_Company As String
            Private m_Product As String
            Private m_Version As Version

            Public ReadOnly Property Title() As String
                Get
                    Return m_Title
                End Get
            End Property

            Public ReadOnly Property Copyright() As String
                Get
                    Return m_Copyright
                End Get
            End Property

            Public ReadOnly Property Description() As String
                Get
                    Return m_Description
                End Get
            End Property

            Public ReadOnly Property Company() As String
                Get
                    Return m_Company
                End Get
            End Property

            Public ReadOnly Property Product() As String
                Get
                    Return m_Product
                End Get
            End Property

            Public ReadOnly Property Version() As Version
                Get
                    Return m_Version
                End Get
            End Property

            Public Sub LoadAssemblyFile(ByVal Path As String)
                ' A missing path leaves m_Asm Nothing, so every property reads Nothing.
                If System.IO.File.Exists(Path) Then
                    m_Asm = System.Reflection.Assembly.LoadFrom(Path)
                    FillAsmInfo()
                End If
            End Sub

            ''' <summary>
            ''' Same attribute scan as the outer FillAsmInfo, but referenced assemblies are not
            ''' collected.
            ''' </summary>
            Private Sub FillAsmInfo()
                If Not m_Asm Is Nothing Then
                    Dim cAttributes() As Object = m_Asm.GetCustomAttributes(True)
                    m_Version = m_Asm.GetName.Version
                    Dim attribute As Object
                    For Each attribute In cAttributes
                        If TypeOf attribute Is System.Reflection.AssemblyTitleAttribute Then
                            m_Title = CStr(attribute.Title)
                        ElseIf TypeOf attribute Is System.Reflection.AssemblyDescriptionAttribute Then
                            m_Description = CStr(attribute.Description)
                        ElseIf TypeOf attribute Is System.Reflection.AssemblyCopyrightAttribute Then
                            m_Copyright = CStr(attribute.Copyright)
                        ElseIf TypeOf attribute Is System.Reflection.AssemblyCompanyAttribute Then
                            m_Company = CStr(attribute.Company)
                        ElseIf TypeOf attribute Is System.Reflection.AssemblyProductAttribute Then
                            m_Product = CStr(attribute.Product)
                        End If
                    Next
                End If
            End Sub
        End Class
    End Class
End Namespace
