' Stand-in for DevExpress XtraReports, a report renderer that is not to be had here: only the
' members that the project calls. It keeps what the code sets on a report; nothing is rendered.
Namespace DevExpress.XtraReports.UI
    Public Class XtraReport
        Public Property DataSource As Object
        Public Property DataMember As String
        Public ReadOnly Property Parameters As New Global.DevExpress.XtraReports.Parameters.ParameterCollection
    End Class

    Public Class XRControl
        Public Property Text As String = ""
        Public ReadOnly Property DataBindings As New XRBindingCollection
    End Class

    Public Class XRLabel
        Inherits XRControl
    End Class

    Public Class XRTableCell
        Inherits XRControl
    End Class

    Public Class XRRichText
        Inherits XRControl
        Public Sub LoadFile(ByVal path As String)
            Text = IO.File.ReadAllText(path)
        End Sub
    End Class

    ''' <summary>A control's property bound to a column, as "Table.Column", of the data source.</summary>
    Public Class XRBinding
        Public ReadOnly PropertyName As String
        Public ReadOnly DataSource As Object
        Public ReadOnly DataMember As String
        Public Sub New(ByVal propertyName As String, ByVal dataSource As Object, ByVal dataMember As String)
            Me.PropertyName = propertyName
            Me.DataSource = dataSource
            Me.DataMember = dataMember
        End Sub
    End Class

    Public Class XRBindingCollection
        Inherits List(Of XRBinding)
        Public Overloads Sub Add(ByVal propertyName As String, ByVal dataSource As Object, ByVal dataMember As String)
            Add(New XRBinding(propertyName, dataSource, dataMember))
        End Sub
    End Class
End Namespace

Namespace DevExpress.XtraReports.Parameters
    Public Class Parameter
        Public Property Name As String
        Public Property Value As Object
    End Class

    ''' <summary>The report's parameters, found by name.</summary>
    Public Class ParameterCollection
        Inherits ObjectModel.KeyedCollection(Of String, Parameter)
        Protected Overrides Function GetKeyForItem(ByVal item As Parameter) As String
            Return item.Name
        End Function
    End Class
End Namespace
