''' <summary>
''' The element's editor panel. One panel serves all elements; Reset binds it to another one.
''' </summary>
Public Class TabFacebook
    Inherits UserControl

    ''' <summary>
    ''' Holds the element being edited. Reset replaces it, so edits go only to the element bound
    ''' last.
    ''' </summary>
    Private m_obj As OBJFacebook
    ''' <summary>
    ''' Set while Init copies values into the controls. Those assignments raise the change events,
    ''' and without the flag the handlers would write half-filled values back or switch the type.
    ''' </summary>
    Private m_filling As Boolean

    Private WithEvents m_type As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private WithEvents m_thispage As New CheckBox With {.Text = "This page"}
    Private WithEvents m_url As New TextBox With {.Width = 200}
    Private WithEvents m_layout As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Private WithEvents m_share As New CheckBox With {.Text = "Share"}
    Private WithEvents m_friendface As New CheckBox With {.Text = "Friend faces"}
    ''' <summary>
    ''' With a minimum of 1, a stored comment count below 1 makes the Value assignment in Init
    ''' throw.
    ''' </summary>
    Private WithEvents m_number As New NumericUpDown With {.Minimum = 1}

    ''' <summary>
    ''' Row i sits at y = 8 + 30i, with its label 4 pixels lower. For example, the Comments row (i =
    ''' 6) is at 188 and its label at 192. Checkbox rows get empty labels because the boxes carry
    ''' their own text.
    ''' </summary>
    Sub New(obj As OBJFacebook, objwrp As LMHypKernelWrp10.CLMObject)
        m_obj = obj
        m_type.Items.AddRange({"Like button", "Recommend button", "Comment box"})
        m_layout.Items.AddRange({OBJFacebook.FacebookLikeButtonTypeStandard, OBJFacebook.FacebookLikeButtonTypeBoxCount, OBJFacebook.FacebookLikeButtonTypeButtonCount, OBJFacebook.FacebookLikeButtonTypeButton})
        Dim labels() As String = {"Type", "", "URL", "Layout", "", "", "Comments"}
        Dim ctrls() As Control = {m_type, m_thispage, m_url, m_layout, m_share, m_friendface, m_number}
        For i As Integer = 0 To ctrls.Length - 1
            Controls.Add(New Label With {.Text = labels(i), .Location = New Point(8, 12 + i * 30), .AutoSize = True})
            ctrls(i).Location = New Point(90, 8 + i * 30)
            Controls.Add(ctrls(i))
        Next
        Size = New Size(320, 230)
    End Sub

    ''' <summary>
    ''' Fills the controls from the element's settings for its current type.
    ''' </summary>
    Sub Init()
        Dim p As String = Prefix()
        m_filling = True
        ' The item order gives 0 for like, 1 for recommend and 2 for comment, the same mapping
        ' TypeChanged uses.
        m_type.SelectedIndex = If(p = "comment", 2, If(p = "recommend", 1, 0))
        m_thispage.Checked = If(p = "comment", m_obj.IsCommentThisPage(), If(p = "recommend", m_obj.IsRecommendThisPage(), m_obj.IsLikeThisPage()))
        ' Keys are built from the prefix, for example "likethisurl" or "commentthisurl".
        m_url.Text = m_obj.m_content(p & "thisurl").ToString
        If p <> "comment" Then
            m_layout.SelectedItem = m_obj.m_content(p & "buttontype").ToString
            m_share.Checked = m_obj.m_content(p & "buttonshare").ToString = "1"
        End If
        ' The friend-face and comment-count keys are read whatever the type, so these controls
        ' keep showing their stored values while disabled.
        m_friendface.Checked = m_obj.m_content("recommendbuttonfriendface").ToString = "1"
        ' CInt throws if the stored comment count is not a number.
        m_number.Value = CInt(m_obj.m_content("commentnumber").ToString)
        m_layout.Enabled = p <> "comment"
        m_share.Enabled = p <> "comment"
        m_friendface.Enabled = p = "recommend"
        m_number.Enabled = p = "comment"
        m_filling = False
    End Sub

    ''' <summary>
    ''' Init runs under m_filling, so rebinding refills the controls without writing anything into
    ''' the new element.
    ''' </summary>
    Sub Reset(obj As OBJFacebook, objwrp As LMHypKernelWrp10.CLMObject)
        m_obj = obj
        Init()
    End Sub

    ''' <summary>
    ''' The start of the setting keys of the element's type: like, recommend or comment.
    ''' </summary>
    Private Function Prefix() As String
        ' Comment is tested before recommend, and any other type falls back to like.
        If m_obj.IsCommentBoxType() Then Return "comment"
        If m_obj.IsRecommendButtonType() Then Return "recommend"
        Return "like"
    End Function

    Private Sub TypeChanged(sender As Object, e As EventArgs) Handles m_type.SelectedIndexChanged
        If m_filling Then Return
        Select Case m_type.SelectedIndex
            Case 0
                m_obj.ChangeTypeToLikeButton()
            Case 1
                m_obj.ChangeTypeToRecommendButton()
            Case 2
                m_obj.ChangeTypeToCommentBox()
        End Select
        ' The type change switches the setting keys, so the controls are refilled from the new
        ' prefix. UpdateBmp then refreshes the preview and size; for example, a comment box
        ' becomes 220 wide.
        Init()
        m_obj.UpdateBmp()
    End Sub

    ''' <summary>
    ''' Writes the controls that apply to the current type into the element.
    ''' </summary>
    Private Sub SettingChanged(sender As Object, e As EventArgs) Handles m_thispage.CheckedChanged, m_url.TextChanged, m_layout.SelectedIndexChanged, m_share.CheckedChanged, m_friendface.CheckedChanged, m_number.ValueChanged
        ' Every control that applies to the current type is written back on any change, not just
        ' the one that changed. The friend-face value is written only for recommend and the count
        ' only for comment, so the other types' keys stay untouched.
        If m_filling Then Return
        Dim p As String = Prefix()
        Select Case p
            Case "like"
                m_obj.ChangeLikeThisPage(m_thispage.Checked)
            Case "recommend"
                m_obj.ChangeRecommendThisPage(m_thispage.Checked)
                m_obj.m_content("recommendbuttonfriendface") = If(m_friendface.Checked, "1", "0")
            Case "comment"
                m_obj.ChangeCommentThisPage(m_thispage.Checked)
                m_obj.m_content("commentnumber") = m_number.Value.ToString
        End Select
        m_obj.m_content(p & "thisurl") = m_url.Text
        If p <> "comment" Then
            ' The combo's text is the layout constant it was filled with, so the stored value
            ' matches what Init selects again.
            m_obj.m_content(p & "buttontype") = m_layout.Text
            m_obj.m_content(p & "buttonshare") = If(m_share.Checked, "1", "0")
        End If
        m_obj.UpdateBmp()
    End Sub

End Class
