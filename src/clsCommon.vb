Public Class clsCommon

    ''' <summary>
    ''' The crew sections in the order the crew list sorts them; clsCrew sorts any other
    ''' department as 9, after them.
    ''' </summary>
    Public Shared ReadOnly CrewSectionList As New List(Of String) From {
        "Direction", "Writing", "Production", "Cinematography", "Film Editing", "Music", "Sound", "Art", "Other"}

    Private Shared ReadOnly m_Roles As New Dictionary(Of String, String()) From {
        {"Direction", {"Director"}},
        {"Writing", {"Original Material By", "Screenwriter", "Writer", "Original Characters By", "Created By", "Story By"}},
        {"Production", {"Producer", "Executive Producer"}},
        {"Cinematography", {"Director of Photography", "Cinematographer"}},
        {"Film Editing", {"Film Editor"}},
        {"Music", {"Composer", "Song Writer", "Theme By"}},
        {"Sound", {"Sound", "Sound Designer", "Supervising Sound Editor", "Sound Editor", "Sound Re-Recording Mixer",
                   "Dialogue Editor", "Sound Mixer", "Dialogue Mixer"}},
        {"Art", {"Production Designer", "Art Director", "Costume Designer", "Makeup Artist", "Visual Effects",
                 "Makeup Effects", "Creature Design"}}}

    ''' <summary>
    ''' The roles of a section, always ending with "Other"; the Other section and any unknown one
    ''' have only "Other".
    ''' </summary>
    Public Shared Function CrewRoleList(Section As String) As List(Of String)
        Dim roles As New List(Of String)
        If m_Roles.ContainsKey(Section) Then roles.AddRange(m_Roles(Section))
        roles.Add("Other")
        Return roles
    End Function

End Class
