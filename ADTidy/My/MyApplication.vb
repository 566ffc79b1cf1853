' Logs a closing marker line to the debug log as the application shuts down.
Namespace My

    Partial Friend Class MyApplication

        Private Sub MyApplication_Shutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shutdown
            Global.ADTidy.Utility.WriteDebugEntry("####### Application Shutting Down #######")
        End Sub

    End Class

End Namespace
