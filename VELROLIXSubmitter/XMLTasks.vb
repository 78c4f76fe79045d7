''' <summary>The GovTalk messages the submitter sends after a submission: poll and delete.</summary>
Public Module XMLTasks
    ''' <summary>
    ''' Default namespace of the GovTalkMessage element in every message Msg builds.
    ''' </summary>
    Friend Const GT As String = "http://www.govtalk.gov.uk/CM/envelope"

    Friend Function PollMsg(ByVal Cls As String, ByVal CorrID As String) As String
        ' Qualifier "poll" with function "submit" asks the gateway for the answer to an earlier
        ' submission, found by its correlation ID; reqResp sends this with the class and
        ' correlation ID read from the submission record.
        Return Msg(Cls, "poll", "submit", CorrID)
    End Function

    Friend Function DeleteMsg(ByVal Cls As String, ByVal CorrID As String) As String
        ' Same envelope with qualifier "request" and function "delete".
        Return Msg(Cls, "request", "delete", CorrID)
    End Function

    Private Function Msg(ByVal Cls As String, ByVal Qual As String, ByVal Fn As String, ByVal CorrID As String) As String
        ' Cls and CorrID are joined into the text as given, without escaping; SenderDetails, Keys
        ' and Body stay empty.
        Return "<?xml version=""1.0"" encoding=""UTF-8""?><GovTalkMessage xmlns=""" & GT & """><EnvelopeVersion>2.0</EnvelopeVersion><Header><MessageDetails>" &
            "<Class>" & Cls & "</Class><Qualifier>" & Qual & "</Qualifier><Function>" & Fn & "</Function><CorrelationID>" & CorrID & "</CorrelationID>" &
            "<Transformation>XML</Transformation></MessageDetails><SenderDetails/></Header><GovTalkDetails><Keys/></GovTalkDetails><Body/></GovTalkMessage>"
    End Function
End Module
