''' <summary>
''' The transfer-in note's layout: the cells and labels that torsaLio.CreatePrint fills and binds,
''' and the report parameter Precision.
''' </summary>
Public Class XtraNorneno
    Inherits XtraReport

    Public CellHead As New XRTableCell With {.Text = "Transfer In"}
    Public cellFromStore, cellFromAddress, cellFromPhone, cellToStoreName, cellToAddress1, cellToPhone As New XRTableCell
    Public CellSNo, cellPName, CellEAN, cellArticle, cellColor, CellSize, cellQty, cellMRP, cellAmount As New XRTableCell
    Public cellTotalQty, cellTotalAmount As New XRTableCell
    Public lblTONo, lblTODate, lblTOSeries, lblFrmStore, lblToStore, lblCusName, lblCusAddress, lblTrNo, lblTrDate As New XRLabel
    Public lblStore, lblStrAddress, lblDLNo, lblStatus, lblSign, lblRemarks, lblGreetings As New XRLabel
    Public lblTerms As New XRRichText With {.Text = "Goods once received are checked and signed for at the store."}

    Public Sub New()
        Parameters.Add(New Parameter With {.Name = "Precision"})
    End Sub
End Class
