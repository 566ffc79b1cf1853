''' <summary>
''' Declares the charts dialog class with no code-behind members of its own.
''' </summary>
Class ViewChartsDialog

End Class
