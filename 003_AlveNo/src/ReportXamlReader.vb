Imports System.IO
Imports System.Xaml

''' <summary>
''' Reads a report's XAML as WPF does, but builds only objects of the WPF and XAML assemblies and
''' of mscorlib's System namespace (strings, numbers), with no data provider, factory method or
''' resource dictionary source. Loose XAML could otherwise create any type and call its methods,
''' and a report may come from someone else.
''' </summary>
Friend Class ReportXamlReader
    Inherits System.Xaml.XamlReader

    ''' <summary>
    ''' Assembly simple names whose types may be built. The allowed check compares them against
    ''' type.Assembly.GetName.Name, so any type from one of these passes unless it derives from
    ''' DataSourceProvider.
    ''' </summary>
    Private Shared ReadOnly allowedAssemblies As String() = {"PresentationFramework", "PresentationCore", "WindowsBase", "System.Xaml"}
    Private ReadOnly inner As XamlXmlReader

    Private Sub New(stream As Stream)
        ' The WPF schema context makes namespaces and types resolve as they do for
        ' Markup.XamlReader, so the forwarded nodes are the ones WPF's loader expects.
        inner = New XamlXmlReader(stream, Markup.XamlReader.GetWpfSchemaContext())
    End Sub

    ''' <summary>
    ''' Markup.XamlReader.Load pulls every node through Read. The first refused node throws
    ''' XamlParseException out of Load, and Using closes the inner reader on both paths.
    ''' </summary>
    Public Shared Function Load(stream As Stream) As Object
        Using reader As New ReportXamlReader(stream)
            Return Markup.XamlReader.Load(reader)
        End Using
    End Function

    Private Shared Function allowed(type As Type) As Boolean
        ' A XamlType with no CLR type (Nothing) is refused. The DataSourceProvider test must come
        ' first, because such providers live in PresentationFramework and would pass the assembly
        ' test.
        If type Is Nothing OrElse GetType(Data.DataSourceProvider).IsAssignableFrom(type) Then Return False
        ' Core-library types pass only when their namespace is exactly System. For example,
        ' System.Int32 passes, while System.IO.File fails because its namespace is System.IO.
        Return allowedAssemblies.Contains(type.Assembly.GetName.Name) OrElse (type.Assembly Is GetType(String).Assembly AndAlso type.Namespace = "System")
    End Function

    Public Overrides Function Read() As Boolean
        ' The node is advanced first and then checked, so the checks see the node the consumer is
        ' about to get. more is returned unchanged, so the end of the stream still comes through.
        Dim more = inner.Read()
        Select Case inner.NodeType
            Case XamlNodeType.StartObject
                If Not allowed(inner.Type.UnderlyingType) Then Throw New Markup.XamlParseException(String.Format("Der Typ {0} ist in einem Bericht nicht erlaubt.", inner.Type.Name))
            Case XamlNodeType.StartMember
                ' x:FactoryMethod is refused on any object. Source is refused only when it is
                ' declared on ResourceDictionary or a subclass, so a Source member of another type
                ' still passes.
                If inner.Member = XamlLanguage.FactoryMethod OrElse (inner.Member.Name = "Source" AndAlso inner.Member.DeclaringType IsNot Nothing AndAlso GetType(ResourceDictionary).IsAssignableFrom(inner.Member.DeclaringType.UnderlyingType)) Then
                    Throw New Markup.XamlParseException(String.Format("{0} ist in einem Bericht nicht erlaubt.", inner.Member.Name))
                End If
        End Select
        Return more
    End Function

    ''' <summary>
    ''' This and the properties below only forward to inner, so the consumer sees exactly the node
    ''' that Read has just checked.
    ''' </summary>
    Public Overrides ReadOnly Property NodeType As XamlNodeType
        Get
            Return inner.NodeType
        End Get
    End Property

    Public Overrides ReadOnly Property IsEof As Boolean
        Get
            Return inner.IsEof
        End Get
    End Property

    Public Overrides ReadOnly Property [Namespace] As NamespaceDeclaration
        Get
            Return inner.Namespace
        End Get
    End Property

    Public Overrides ReadOnly Property Type As XamlType
        Get
            Return inner.Type
        End Get
    End Property

    Public Overrides ReadOnly Property Value As Object
        Get
            Return inner.Value
        End Get
    End Property

    Public Overrides ReadOnly Property Member As XamlMember
        Get
            Return inner.Member
        End Get
    End Property

    Public Overrides ReadOnly Property SchemaContext As XamlSchemaContext
        Get
            Return inner.SchemaContext
        End Get
    End Property

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then inner.Close()
        MyBase.Dispose(disposing)
    End Sub
End Class
