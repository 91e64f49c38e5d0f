Namespace App.Support
''' <summary>The licence fail handlers of the TIN slope/aspect and Z characteristics wizards, and their key filter.</summary>
Partial Module GeoHelpers

    Private Const NotLicensedText As String = "This tool is not licensed. Nothing has been computed."

    ''' <summary>The TIN slope/aspect wizard's licence check failed: tells the user and returns False.</summary>
    Public Function ET_CheckSettings(ByVal sTitle As String) As Boolean
        MsgBox(NotLicensedText, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, sTitle)
        Return False
    End Function

    ''' <summary>The Z characteristics wizard's licence check failed: tells the user and returns False.</summary>
    Public Function ET_ShowScriptHelp(ByVal sTitle As String) As Boolean
        Return ET_CheckSettings(sTitle)
    End Function

    ''' <summary>The key filter of a real-number box: ET_CheckReal (True rejects the key); bFlag is not used.</summary>
    Public Function ET_CheckDouble(ByRef tBox As System.Windows.Forms.TextBox, ByVal ch As Char, ByVal bFlag As Boolean) As Boolean
        Return ET_CheckReal(tBox, ch)
    End Function
End Module
End Namespace
