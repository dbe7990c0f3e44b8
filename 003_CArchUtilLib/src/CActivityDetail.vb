''' <summary>
''' Relays activity level and detail text to subscribers as events, passing the shared
''' gbCancelRequested flag by reference so that any handler can set it.
''' </summary>
Friend Class CActivityDetail

    Friend Event ActivityLevelChange(ByVal Level As String, ByRef Cancel As Boolean)
    Friend Event ActivityDetailChange(ByVal Detail As String, ByRef Cancel As Boolean)

    Friend Sub WriteActivityDetail(ByVal sDetail As String)

        RaiseEvent ActivityDetailChange(sDetail, gbCancelRequested)

    End Sub

    Friend Sub WriteActivityLevel(ByVal sLevel As String)

        RaiseEvent ActivityLevelChange(sLevel, gbCancelRequested)

    End Sub

End Class
