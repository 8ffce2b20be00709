Public Class LegendForm
    Private Sub LegendForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim appVersion As Version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        Me.Text = "Φόρμα Επεξήγησης Χρωμάτων : " & appVersion.Major.ToString & "." & appVersion.Minor.ToString & "." & appVersion.Build.ToString & "." & appVersion.Revision.ToString

        Dim workingRectangle As Rectangle = Screen.PrimaryScreen.WorkingArea

        ' Puts the right edge flush with the working area, which excludes the taskbar.
        Me.Left = workingRectangle.Right - Me.Width
        ' Centres the form vertically in the working area, then lifts it 90 pixels, but never
        ' above the top of the working area. Integer
        ' division keeps the result whole: a 1040 high area and a 670 high form give (1040 - 670)
        ' \ 2 - 90 = 95.
        Me.Top = Math.Max(workingRectangle.Top, (workingRectangle.Height - Me.Height) \ 2 - 90)


        Label1.Text = ""
        Label1.Visible = False


        '1η σειρά
        Panel1.BackColor = Color.LightCoral
        ' Each PanelN and TextBoxN share one table row, so a colour and its text must change
        ' together.
        TextBox1.Text = "Εκκρεμεί Έλεγχος για να γίνουν συσχετίσεις που αφορούν την μέρα επιλογής ταξινόμησης."

        '2η σειρά
        Panel2.BackColor = Color.Wheat
        TextBox2.Text = "Εκκρεμεί Έλεγχος για να γίνουν συσχετίσεις που αφορούν διαφορετικές μέρες ταξινόμησης από αυτή που έγινε επιλογή. (Μπορεί το υπουργείο να έχει στείλει παρελθοντικές μέρες)"

        '3η σειρά
        Panel3.BackColor = Color.LightBlue
        TextBox3.Text = "Η εγγραφή έχει συσχετιστεί ήδη ή ανήκει σε κατηγορία που δεν γίνονται συσχετίσεις."

        '4η σειρά
        Panel4.BackColor = Color.White
        TextBox4.Text = "Αφορά χρώμα σε κελί(α) και όχι σε όλη την γραμμή, και εμφανίζεται όταν έχει εφαρμοστεί κανόνας."


        '5η σειρά
        Panel5.BackColor = Color.LightSkyBlue
        TextBox5.Text = "Αφορά χρώμα σε κελί(α) και όχι σε όλη την γραμμή, και εμφανίζεται όταν έχει μεταβληθεί το Model με την προσθήκη Kwat."


        '6η σειρά
        Panel6.BackColor = Color.Yellow
        TextBox6.Text = "Αφορά χρώμα σε κελί(α) και όχι σε όλη την γραμμή, και εμφανίζεται όταν έχει τροποποιηθεί το Make,Model,Range από τον χρήστη."

        '7η σειρά
        Panel7.BackColor = Color.LightGray
        TextBox7.Text = "Εμφανίζεται στην κολώνα Selected όταν δεν επίτρέπεται η επιλογή της γραμμής, ή σε ολόκληρη γραμμή εαν αποτύχει το Update της γραμμής στον πίνακα AllRev."


        Label1.Select()
    End Sub
End Class
