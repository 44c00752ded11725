Partial Class frmLineCalculator
    Inherits System.Windows.Forms.Form

    Friend WithEvents MI_InsertYEntry As System.Windows.Forms.MenuItem
    Friend WithEvents MI_InsertInY As System.Windows.Forms.MenuItem
    Friend WithEvents MI_SpeakY As System.Windows.Forms.MenuItem
    Friend WithEvents MI_UserConstantZ As System.Windows.Forms.MenuItem
    Friend WithEvents MI_InsertZ As System.Windows.Forms.MenuItem
    Friend WithEvents MI_InsertZEntry As System.Windows.Forms.MenuItem
    Friend WithEvents MI_InsertInZ As System.Windows.Forms.MenuItem
    Friend WithEvents MI_SpeakZ As System.Windows.Forms.MenuItem
    Friend WithEvents MI_conversion As System.Windows.Forms.MenuItem
    Friend WithEvents MI_FahrenheitInCelsius As System.Windows.Forms.MenuItem
    Friend WithEvents MI_InchInCentimetre As System.Windows.Forms.MenuItem
    Friend WithEvents MI_RadiansInDegree As System.Windows.Forms.MenuItem
    Friend WithEvents MI_DegreeInRadians As System.Windows.Forms.MenuItem
    Friend WithEvents MI_edit As System.Windows.Forms.MenuItem
    Friend WithEvents MI_clear_calculation_line As System.Windows.Forms.MenuItem
    Friend WithEvents MI_clear_character_backward As System.Windows.Forms.MenuItem
    Friend WithEvents MI_memory_last_and_clear As System.Windows.Forms.MenuItem
    Friend WithEvents MI_memory_list_clear As System.Windows.Forms.MenuItem
    Friend WithEvents MI_calculator_line_list_clear As System.Windows.Forms.MenuItem
    Friend WithEvents MI_CopyResultIntoClipboard As System.Windows.Forms.MenuItem
    Friend WithEvents MI_view As System.Windows.Forms.MenuItem
    Friend WithEvents MI_calculator_line_list As System.Windows.Forms.MenuItem
    Friend WithEvents MI_calculator_line_list_next As System.Windows.Forms.MenuItem
    Friend WithEvents MI_calculator_line_list_previous As System.Windows.Forms.MenuItem
    Friend WithEvents MI_calculator_line_list_last As System.Windows.Forms.MenuItem
    Friend WithEvents MI_memory_list As System.Windows.Forms.MenuItem
    Friend WithEvents MI_memory_list_next As System.Windows.Forms.MenuItem
    Friend WithEvents MI_memory_list_previous As System.Windows.Forms.MenuItem
    Friend WithEvents MI_memory_list_last As System.Windows.Forms.MenuItem
    Friend WithEvents MI_extra As System.Windows.Forms.MenuItem
    Friend WithEvents MI_memory_functions As System.Windows.Forms.MenuItem
    Friend WithEvents MI_memory_last_insert As System.Windows.Forms.MenuItem
    Friend WithEvents MI_memory_add As System.Windows.Forms.MenuItem
    Friend WithEvents MI_memory_plus As System.Windows.Forms.MenuItem
    Friend WithEvents MI_memory_minus As System.Windows.Forms.MenuItem
    Friend WithEvents MI_speak_memory_list_last As System.Windows.Forms.MenuItem
    Friend WithEvents MI_speakcalculationlineverbalized As System.Windows.Forms.MenuItem
    Friend WithEvents MI_settings As System.Windows.Forms.MenuItem
    Friend WithEvents MI_MAIN As System.Windows.Forms.MenuItem
End Class
