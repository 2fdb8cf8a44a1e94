''' <summary>
''' Lists the EAN codes that the Save of Matrix Extension found duplicated (EAN Code, Item Code,
''' Duplicated in). The caller binds UltraGrid1 and shows the form without waiting for it.
''' </summary>
Public Class DuplicateEancode

End Class
