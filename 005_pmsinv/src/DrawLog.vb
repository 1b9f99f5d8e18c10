''' <summary>
''' The type of the currentDL locals that import_items_page declares beside currentID and nextID
''' while it loads new items; the page reads and sets no member of it.
''' </summary>
Public Class DrawLog
End Class
