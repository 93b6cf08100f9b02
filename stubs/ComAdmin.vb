' Stand-in for the COM+ catalog (COMAdmin.COMAdminCatalog): the applications and their components
' are kept in an XML file that the environment variable STUB_COMPLUS_CATALOG names (by default
' complus-catalog.xml beside this library). CreateInstance is COM+ activation as the store's
' stand-in needs it: the component's dll loaded, its class created, Construct called with the
' component's construct string.
Imports System.Runtime.InteropServices
Imports System.Xml.Linq

Namespace COMAdmin

    <ProgId("COMAdmin.COMAdminCatalog")>
    Public Class COMAdminCatalog

        Friend Shared ReadOnly Property FileName As String
            Get
                Dim name As String = Environment.GetEnvironmentVariable("STUB_COMPLUS_CATALOG")
                If String.IsNullOrEmpty(name) Then name = IO.Path.Combine(IO.Path.GetDirectoryName(GetType(COMAdminCatalog).Assembly.Location), "complus-catalog.xml")
                Return name
            End Get
        End Property

        Friend Shared Function Load() As XElement
            If IO.File.Exists(FileName) Then Return XElement.Load(FileName)
            Return New XElement("catalog")
        End Function

        Private Shared Function FindApplication(ByVal catalog As XElement, ByVal appName As String) As XElement
            For Each app As XElement In catalog.Elements("application")
                If String.Equals(CStr(app.Attribute("Name")), appName, StringComparison.OrdinalIgnoreCase) Then Return app
            Next
            Throw New COMException("The application " & appName & " is not in the catalog.", &H80110401)
        End Function

        Public Function GetCollection(ByVal name As String) As COMAdminCatalogCollection
            ' Only "Applications" is known to this stub; the COM+ catalog offers many more
            ' collections.
            If name <> "Applications" Then Throw New COMException("Unknown collection " & name, &H80110401)
            Return New COMAdminCatalogCollection
        End Function

        ''' <summary>Installs every public class of the dll that derives from ServicedComponent,
        ''' under its full name.</summary>
        Public Sub InstallComponent(ByVal bstrApplIdOrName As String, ByVal bstrDLL As String, ByVal bstrTLB As String, ByVal bstrPSDLL As String)
            Dim catalog As XElement = Load()
            Dim app As XElement = FindApplication(catalog, bstrApplIdOrName)
            Dim dll As String = IO.Path.GetFullPath(bstrDLL)
            For Each t As Type In Reflection.Assembly.LoadFrom(dll).GetExportedTypes()
                Dim b As Type = t.BaseType
                While b IsNot Nothing AndAlso b.FullName <> "System.EnterpriseServices.ServicedComponent"
                    b = b.BaseType
                End While
                If b Is Nothing OrElse t.IsAbstract Then Continue For
                app.Add(New XElement("component", New XAttribute("ProgID", t.FullName), New XAttribute("DLL", dll), New XAttribute("ConstructorString", "")))
            Next
            catalog.Save(FileName)
        End Sub

        ''' <summary>
        ''' ShutdownApplication and StartApplication only check that the application is in the
        ''' catalog file; COM+ stops or starts its processes.
        ''' </summary>
        Public Sub ShutdownApplication(ByVal bstrApplIdOrName As String)
            FindApplication(Load(), bstrApplIdOrName)
        End Sub

        Public Sub StartApplication(ByVal bstrApplIdOrName As String)
            FindApplication(Load(), bstrApplIdOrName)
        End Sub

        ''' <summary>The installed component's object, or Nothing when no installed application
        ''' holds the class.</summary>
        Public Function CreateInstance(ByVal progId As String) As Object
            For Each component As XElement In Load().Elements("application").Elements("component")
                If Not String.Equals(CStr(component.Attribute("ProgID")), progId, StringComparison.OrdinalIgnoreCase) Then Continue For
                Dim t As Type = Reflection.Assembly.LoadFrom(CStr(component.Attribute("DLL"))).GetType(CStr(component.Attribute("ProgID")), True, True)
                Dim obj As Object = Activator.CreateInstance(t)
                Dim construct As Reflection.MethodInfo = t.GetMethod("Construct", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public, Nothing, {GetType(String)}, Nothing)
                If construct IsNot Nothing Then construct.Invoke(obj, {CStr(component.Attribute("ConstructorString"))})
                Return obj
            Next
            Return Nothing
        End Function
    End Class

    Public Class COMAdminCatalogObject
        Friend Element As XElement

        Public ReadOnly Property Name As Object
            Get
                Return Value("Name")
            End Get
        End Property

        Public Property Value(ByVal bstrPropName As String) As Object
            Get
                Return CStr(Element.Attribute(bstrPropName))
            End Get
            Set(ByVal v As Object)
                Element.SetAttributeValue(bstrPropName, v)
            End Set
        End Property
    End Class

    Public Class COMAdminCatalogCollection
        Private items As New List(Of COMAdminCatalogObject)

        Public Sub Populate()
            items.Clear()
            For Each app As XElement In COMAdminCatalog.Load().Elements("application")
                items.Add(New COMAdminCatalogObject With {.Element = app})
            Next
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        Public ReadOnly Property Item(ByVal lIndex As Integer) As COMAdminCatalogObject
            Get
                Return items(lIndex)
            End Get
        End Property

        Public Function Add() As COMAdminCatalogObject
            Dim obj As New COMAdminCatalogObject With {.Element = New XElement("application")}
            items.Add(obj)
            Return obj
        End Function

        Public Sub Remove(ByVal lIndex As Integer)
            items.RemoveAt(lIndex)
        End Sub

        ''' <summary>
        ''' This stub returns the count of all applications, where COM+ returns the number of
        ''' changed objects.
        ''' </summary>
        Public Function SaveChanges() As Integer
            Dim catalog As New XElement("catalog")
            For Each obj As COMAdminCatalogObject In items
                catalog.Add(obj.Element)
            Next
            catalog.Save(COMAdminCatalog.FileName)
            Return items.Count
        End Function
    End Class

End Namespace
