''' <summary>
''' Form helpers bound to the application's settings.
''' </summary>
Public Module AppUtil

    ''' <summary>Give a form the dark theme, in the blue or grey variant the settings choose</summary>
    Public Sub SetDark(CurFrm As Control)
        DotNetSupp.GenForms.SetDark(CurFrm, AppSupport.AppUseBlu)
    End Sub

    ''' <summary>DotNetSupp's GenForms.SetDark; here so unqualified SetDark calls find both overloads in one module</summary>
    Public Sub SetDark(CurFrm As Control, UseBlu As Boolean)
        DotNetSupp.GenForms.SetDark(CurFrm, UseBlu)
    End Sub

End Module
