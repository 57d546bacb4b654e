''' <summary>
''' The reply report from Session("GetSMSReplyListDS"), shown as SMSListBrowse shows the SMS List,
''' with the keys GetSMSReplyListDetail clears.
''' </summary>
Public Class SMSReplyListBrowse
    Inherits SMSListBrowse

    Public Sub New()
        sDataSetKey = "GetSMSReplyListDS"
        sKeyPrefix = "SMSReplyList"
        sCriteriaPage = "GetSMSReplyListDetail.aspx"
    End Sub

End Class
