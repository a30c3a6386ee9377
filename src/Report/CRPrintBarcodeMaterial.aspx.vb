' Stands in for the Crystal Reports page Report/CRPrintBarcodeMaterial.aspx of the full program, a renderer that is
' not rebuilt here: the material labels (code, name, barcode) of the staged table, shown as CRPrintBarcode shows its own.
Public Class CRPrintBarcodeMaterial
    Inherits CRPrintBarcode

    Protected Overrides ReadOnly Property LabelSql As String
        Get
            Return "SELECT m.MaterialCode, m.MaterialName, m.MaterialBarCode, t.DocumentNumber, t.DocumentLOT, t.Qty FROM {0} t INNER JOIN materials m ON t.MaterialID=m.MaterialID"
        End Get
    End Property
End Class
