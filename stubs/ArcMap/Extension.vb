' A plain stand-in for the host program (ArcMap): loads the extension assembly as a plug-in, calls
' each class's ComRegisterFunction as COM registration would, and finds the registered commands and
' command bars by the keys that registration recorded (MxCommands / MxCommandBars of the stand-in
' API). Items are created by ProgId with CreateObject, as the host does; unknown ProgIds are skipped.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.SystemUI

''' <summary>The host's item definition, filled by IToolBarDef/IMenuDef.GetItemInfo.</summary>
Friend Class ItemDef
    Implements IItemDef
    Private m_id As String, m_group As Boolean
    Public Property ID() As String Implements IItemDef.ID
        Get
            Return m_id
        End Get
        Set(ByVal v As String)
            m_id = v
        End Set
    End Property
    Public Property Group() As Boolean Implements IItemDef.Group
        Get
            Return m_group
        End Get
        Set(ByVal v As Boolean)
            m_group = v
        End Set
    End Property
End Class

Friend Class Extension
    Public ReadOnly Assembly As Assembly
    ''' <summary>Registered classes: commands and tools, then toolbars and menus, in registration order.</summary>
    Public ReadOnly Commands As New List(Of Type), Bars As New List(Of Type)

    Public Sub New(ByVal dllPath As String)
        Assembly = Assembly.LoadFrom(dllPath)
    End Sub

    Private Function Types() As Type()
        Try
            Return Assembly.GetTypes()
        Catch ex As ReflectionTypeLoadException
            Return ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
        End Try
    End Function

    ''' <summary>Calls every class's ComRegisterFunction with its type, then reads the recorded keys.</summary>
    Public Sub Register(ByVal report As Action(Of String))
        For Each t In Types()
            For Each m In t.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.DeclaredOnly)
                If m.GetCustomAttributes(GetType(ComRegisterFunctionAttribute), False).Length = 0 Then Continue For
                Try
                    m.Invoke(Nothing, New Object() {t})
                Catch ex As Exception
                    report("Registration of " & t.FullName & " failed: " & Describe(ex))
                End Try
            Next
        Next
        Commands.AddRange(MxCommands.Registered.Select(AddressOf TypeOfKey).Where(Function(t) t IsNot Nothing))
        Bars.AddRange(MxCommandBars.Registered.Select(AddressOf TypeOfKey).Where(Function(t) t IsNot Nothing))
    End Sub

    ''' <summary>The class whose GUID a key "CLSID\{guid}" or "HKEY_CLASSES_ROOT\CLSID\{guid}" names.</summary>
    Private Function TypeOfKey(ByVal key As String) As Type
        Dim a = key.LastIndexOf("{"c), b = key.LastIndexOf("}"c)
        If a < 0 OrElse b < a Then Return Nothing
        Dim g As Guid
        If Not Guid.TryParse(key.Substring(a + 1, b - a - 1), g) Then Return Nothing
        Return Types().FirstOrDefault(Function(t) t.IsClass AndAlso t.GUID = g)
    End Function

    Public Shared Function ProgIdOf(ByVal t As Type) As String
        Dim p = CType(Attribute.GetCustomAttribute(t, GetType(ProgIdAttribute)), ProgIdAttribute)
        Return If(p Is Nothing, t.FullName, p.Value)
    End Function

    ''' <summary>The object of that ProgId, or Nothing where no class answers it.</summary>
    Public Shared Function Create(ByVal progId As String) As Object
        Try
            Return CreateObject(progId)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>An exception's type and message, with the innermost cause.</summary>
    Public Shared Function Describe(ByVal ex As Exception) As String
        While (TypeOf ex Is TargetInvocationException OrElse TypeOf ex Is TypeInitializationException) AndAlso ex.InnerException IsNot Nothing
            ex = ex.InnerException
        End While
        Return ex.GetType().Name & ": " & ex.Message
    End Function
End Class
