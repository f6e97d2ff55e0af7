Partial Class MED_Datalogger
    Inherits System.Windows.Forms.Form

    Friend WithEvents SeriennummerSendenToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents FrenchToolStripMenuItem As ToolStripMenuItem
End Class
