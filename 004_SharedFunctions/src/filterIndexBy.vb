''' <summary>
''' Turns a selected index into a RowFilter expression on LevelsID. The filter is fixed in the
''' constructor and only read afterwards through the RowFilter property.
''' </summary>
Public Class filterIndexBy
Private m_RowFilter As String
Public ReadOnly Property RowFilter() As String
    Get
        Return m_RowFilter

    End Get
End Property
''' <summary>
''' Index 0 means no filter. Indexes 1 to 9 select LevelsID equal to the index minus one, as a
''' quoted string, so 3 gives LevelsID='2'. Any other index leaves the filter Nothing.
''' </summary>
Public Sub New(ByVal SelectedIndex As Integer)
    If SelectedIndex = 0 Then
        m_RowFilter = ""
    ElseIf SelectedIndex = 1 Then
        m_RowFilter = "LevelsID='0'"
    ElseIf SelectedIndex = 2 Then
        m_RowFilter = "LevelsID='1'"
    ElseIf SelectedIndex = 3 Then
        m_RowFilter = "LevelsID='2'"
    ElseIf SelectedIndex = 4 Then
        m_RowFilter = "LevelsID='3'"
    ElseIf SelectedIndex = 5 Then
        m_RowFilter = "LevelsID='4'"
    ElseIf SelectedIndex = 6 Then
        m_RowFilter = "LevelsID='5'"
    ElseIf SelectedIndex = 7 Then
        m_RowFilter = "LevelsID='6'"
    ElseIf SelectedIndex = 8 Then
        m_RowFilter = "LevelsID='7'"
    ElseIf SelectedIndex = 9 Then
        m_RowFilter = "LevelsID='8'"
    End If
End Sub
End Class
