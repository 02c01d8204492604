''' <summary>
''' The school cycles that fill the forms' combo boxes: ciclo1 is shown, ciclo2 is the value
''' (such as "2024-2025 S1") and detalle is the cycle's detail shown beside the combo.
''' </summary>
<System.ComponentModel.DesignerCategory("code")>
Partial Public Class DataSet1
    Inherits DataSet

    Public Sub New()
        For Each nombre As String In {"CiclosEscolares", "CiclosEscolares1"}
            Dim tabla As DataTable = Tables.Add(nombre)
            For Each columna As String In {"ciclo1", "ciclo2", "detalle"}
                tabla.Columns.Add(columna, GetType(String))
            Next
        Next
    End Sub

    Public ReadOnly Property CiclosEscolares() As DataTable
        Get
            Return Tables("CiclosEscolares")
        End Get
    End Property

    Public ReadOnly Property CiclosEscolares1() As DataTable
        Get
            Return Tables("CiclosEscolares1")
        End Get
    End Property
End Class

Namespace DataSet1TableAdapters

    ''' <summary>
    ''' Reads the database's CiclosEscolares table, the placeholder [Elige] first.
    ''' </summary>
    <System.ComponentModel.DesignerCategory("code")>
    Partial Public Class CiclosEscolaresTableAdapter
        Inherits System.ComponentModel.Component

        Public Property ClearBeforeFill() As Boolean = True

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            ' The connection string is read here and not when the adapter is created, because the
            ' form's constructor changes it after InitializeComponent.
            Using adaptador As New SqlClient.SqlDataAdapter("SELECT ciclo1, ciclo2, detalle FROM CiclosEscolares ORDER BY CASE WHEN ciclo2 = '[Elige]' THEN 0 ELSE 1 END, ciclo2 DESC", My.Settings.conexion)
                If ClearBeforeFill Then
                    dataTable.Clear()
                End If
                Return adaptador.Fill(dataTable)
            End Using
        End Function
    End Class

    Partial Public Class CiclosEscolares1TableAdapter
        Inherits CiclosEscolaresTableAdapter
    End Class
End Namespace
