''' <summary>
''' Shows a read-only history of application releases, with a list of versions on one side and the
''' selected release's details in a rich text box. On load, the form writes the running assembly's
''' four-part version into its caption and a label. It then rebuilds the in-memory release list and
''' binds it to the list box. Finally it selects the first entry, so the details pane is filled
''' before the user clicks anything. After that, selection changes drive the detail text and the
''' exit button closes the form; the list is only read once it is built.
''' </summary>
Public Class VersionVaultForm
    ''' <summary>
    ''' Backing list for the list box's DataSource. LoadVault replaces this reference with a sorted
    ''' copy rather than reordering it in place, so binding must happen after LoadVault returns or
    ''' the list box would show the unsorted original.
    ''' </summary>
    Private VaultItems As New List(Of VersionVaultItemClass)

    Private Sub VersionVaultForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Reads the version of the assembly containing this form, so the caption and label show
        ' that assembly's version.
        Dim ver = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version
        ' Joins all four version parts with dots. The label below builds the same string
        ' separately, so a format change must be made in both places.
        Me.Text = "Φόρμα Εκδόσεων Εφαρμογής : " & ver.Major & "." & ver.Minor & "." & ver.Build & "." & ver.Revision

        lblCurrentVersion.Text = "Τρέχουσα Έκδοση Εφαρμογής : " & ver.Major & "." & ver.Minor & "." & ver.Build & "." & ver.Revision

        ' Must run before the DataSource assignment because it swaps the list object the binding
        ' will point at.
        LoadVault()

        ' Makes the form a fixed-size window; with maximize and minimize also disabled, the layout
        ' of the list and details pane cannot be stretched.
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False

        ' Clearing DataSource first forces the list box to drop any earlier binding and read the
        ' new list object fresh. A plain List(Of T) raises no change notifications, so reassigning
        ' alone could leave stale items showing.
        lstVersions.DataSource = Nothing
        lstVersions.DataSource = VaultItems

        ' Guards the empty case: setting SelectedIndex to 0 on an empty list box would throw. When
        ' it does run, the assignment raises SelectedIndexChanged and fills the details pane with
        ' the newest release, which is first after the descending sort.
        If lstVersions.Items.Count > 0 Then
            lstVersions.SelectedIndex = 0
        End If
    End Sub

    Private Sub LoadVault()

        ' Empties the list so that a repeated call does not duplicate entries. After the first
        ' call the field already holds the sorted copy, and that copy is what gets cleared.
        VaultItems.Clear()
        ' Each Description carries its own trailing line breaks, which only pad the bottom of the
        ' details pane; paragraph spacing inside an entry comes from the embedded
        ' Environment.NewLine pairs.
        VaultItems.Add(New VersionVaultItemClass With {.VersionNo = "2.0.0.6", .ReleaseDate = New Date(2026, 3, 1), .Title = "Προσθήκη API στην Azure", .Description = "Βασική αλλαγή σε API της Azure, ώστε εάν η IP του χρήστη δεν είναι περασμένη στο firewall της Azure, αυτόματα η εφαρμογή να μπορεί να εισάγει την IP του χρήστη και να μην χρειάζεται ο χρήστης να πάει μόνος του να την περάσει στο Azure Portal.." & Environment.NewLine})
        VaultItems.Add(New VersionVaultItemClass With {.VersionNo = "2.0.0.7", .ReleaseDate = New Date(2026, 3, 8), .Title = "Ποικιλία αλλαγών σε πολλάπλές φόρμες. ", .Description = "1. Αλλαγή στη διαδικασία εισαγωγής εγγραφών στον Allrev. Πλέον ο χρήστης μπορεί να εισάγει εγγραφές χωρίς να έχει κάνει τις απαραίτητες διορθώσεις." & Environment.NewLine & Environment.NewLine & "2. Υπάρχει δυνατότητα εξαγωγής αρχείου XLS για όλες τις εγγραφές που ο χρήστης χρειάζεται να συσχετίσει. Σε αυτό το Excel αναφέρονται οι αρχικές τιμές, οι τελικές τιμές που έχουν προέλθει από κανόνες, καθώς επίσης και αλλαγές που μπορεί να έπραξε ο χρήστης. Ένα τέτοιο Excel πατάγεται μετά τη διαδικασία εισαγωγής των καινούργιων εγγραφών στον Allrev.." & Environment.NewLine & Environment.NewLine & "3. Υπάρχει πλέον η δυνατότητα να γίνονται ενημερώσεις στον πίνακα του AllRev μόνο στα πεδία Make, Model και Range, χρησιμοποιώντας ο χρήστης φίλτρα ώστε να διαλέξει τις εγγραφές που θέλει να ενημερώσει." & Environment.NewLine & Environment.NewLine & "4. Ο χρήστης έχει τη δυνατότητα διαγραφής εγγραφών από τη φόρμα οχημάτων διαγωνισμού, επιλέγοντας την γραμμή ή τις γραμμές που τον ενδιαφέρουν, πατάει το σχετικό κουμπί και αυτές δεν σβήνονται από τον πίνακα, αλλά μαρκάρονται ως inactive. " & Environment.NewLine & Environment.NewLine})
        VaultItems.Add(New VersionVaultItemClass With {.VersionNo = "2.0.0.8", .ReleaseDate = New Date(2026, 4, 23), .Title = "Ποικιλία αλλαγών σε πολλάπλές φόρμες. ", .Description = "1. Δημιουργία φόρμας διαγραφής και εισαγωγής νέων εγγραφών στο πίνακα Vacation Table, ώστε ο χρήστης κάθε νέα χρονιά να εισάγει τις αργίες του έτους, το οποίο επηρεάζει την εξαγωγή των report, καθώς και τη μετακίνηση των αρχείων Daily Tax σε περίπτωση που η μέρα κατά την οποία γίνεται η εισαγωγή είναι αργία και θα πρέπει να μεταφερθεί σε άλλη ημέρα. Στη φόρμα ο χρήστης έχει την επιλογή διαγραφής μιας ημερομηνίας που έχει ήδη καταχωρηθεί σαν αργία και εισαγωγή πολλαπλών αρχείων στο σύστημα. Κατά τη διάρκεια της εισαγωγής γίνεται ένας προέλεγχος αν τυχόν η ημερομηνία υπάρχει ήδη, αν η ημερομηνία έχει γραφτεί δύο φορές από τον χρήστη, αν η ημερομηνία είναι λάθος δηλωμένη και δεν αντιστοιχεί σε ημερομηνία τρέχοντος έτους, καθώς επίσης και αν τυχόν το διαχωριστικό το οποίο έχουμε επιλέξει και είναι το VBTab είναι δηλωμένο στο δίστιλο που εισάγει ο χρήστης." & Environment.NewLine & Environment.NewLine & "2. Κατά την εκκίνηση της εφαρμογής, αν η ημερομηνία είναι μεγαλύτερη από 10 Δεκεμβρίου για οποιοδήποτε έτος, γίνεται ένας έλεγχος αν τυχόν στον πίνακα των αργιών έχουν τουλάχιστον συμπληρωθεί πέντε εγγραφές αργιών. Αν ο πίνακας έχει μηδέν εγγραφές ή λιγότερο των πέντε αργιών για το επόμενο έτος, τότε εμφανίζεται μήνυμα που προτρέπει τον χρήστη να μπει στη φόρμα και να φτιάξει, να εισάγει, να καταχωρίσει νέες αργίες." & Environment.NewLine & Environment.NewLine & "3. Κατά την παραγωγή των report και συγκεκριμένα στο κουμπί που αναφέρεται σαν 'παραγωγή δεδομένων για σύγκριση', τα δεδομένα τα οποία έβγαιναν σε αυτή τη μορφή, δυσκόλευαν τον χρήστη να χρησιμοποιήσει το κουμπί αντιγραφής στο clipboard και να τα φέρει σε κάποιο Excel. Οπότε προστέθηκε άλλο ένα κουμπί που λέγεται άνοιγμα με XLS, το οποίο ο χρήστης μπορεί να πάρει το ίδιο αποτέλεσμα του report και να το δει σε ένα μορφοποιημένο αρχείο Excel. Και από εκεί και μετά να κάνει τις αντιγραφές και τις επικολλήσεις που επιθυμεί." & Environment.NewLine & Environment.NewLine & "4. α) Οι εκπομπές CO₂ δεν αποτελούν πλέον υποχρεωτικό πεδίο και η προεπιλεγμένη τιμή ορίζεται στο μηδέν." & Environment.NewLine & Environment.NewLine & "   β) Πραγματοποιήθηκε διόρθωση στον κώδικα, ώστε να επιτρέπεται η εκ νέου καταχώρηση οχήματος διαγωνισμού που έχει ήδη εισαχθεί στο παρελθόν και έχει διαγραφεί για οποιονδήποτε λόγο." & Environment.NewLine & Environment.NewLine & "   γ) Το πεδίο του μεικτού βάρους για τα φορτηγά επεκτάθηκε από τέσσερα (4) σε έξι (6) ψηφία." & Environment.NewLine & Environment.NewLine & Environment.NewLine & Environment.NewLine})
        VaultItems.Add(New VersionVaultItemClass With {.VersionNo = "2.0.0.9", .ReleaseDate = New Date(2026, 4, 24), .Title = "Ποικιλία αλλαγών σε πολλάπλές φόρμες. ", .Description = "1. Αλλαγή της AKRegistrationClassLibrary με νέα έκδοση διότι το DLL 'έβλεπε' το νέο Domain και όχι το παλίο." & Environment.NewLine & Environment.NewLine & Environment.NewLine & Environment.NewLine})
        VaultItems.Add(New VersionVaultItemClass With {.VersionNo = "2.0.0.10", .ReleaseDate = New Date(2026, 4, 26), .Title = "Ποικιλία αλλαγών σε πολλάπλές φόρμες. ", .Description = "1. Κατά τη διαδικασία που ο χρήστης ανοίγει τη φόρμα των reports, το σύστημα ψάχνει αν τυχόν υπάρχουν διπλοεγγραφές στον πίνακα AllRev. Αν βρει, εμφανίζει ένα μήνυμα στο οποίο αναφέρεται ότι υπάρχουν ανακριβή στοιχεία και πρέπει να τα διορθώσει πριν προβεί στην παραγωγή του report και στη συνέχεια εμφανίζει στο datagrid τις διπλοεγγραφές, έτσι ώστε ο χρήστης να κάνει τις απαραίτητες διορθώσεις." & Environment.NewLine & Environment.NewLine & "2. Έγινε προσθήκη ενός κουμπιού στην φόρμα AllRev, ώστε οι χρήστες να μπορούν να εξάγουν τον πίνακα σε Excel." & Environment.NewLine & Environment.NewLine & "3. Έχει οριστεί ένας προέλεγχος κατά τη διαδικασία μεταφορά των συσχετίσεων στον πίνακα AllRef, κατά τον οποίο, αν τυχόν ο χρήστης έχει επιλέξει εγγραφή που ο κωδικός οχήματος είναι τύπου 'Μ', η εγγραφή αναιρείται αυτόματα, εμφανίζει ένα μήνυμα ενημερώνοντάς τον ότι αυτή η εγγραφή δεν μπορεί αυτόματα να περάσει στον AllRev και του ζητά είτε να συνεχίσει όλες τις υπόλοιπες, είτε να κάνει cancel για να ξαναδεί τις επιλογές του." & Environment.NewLine & Environment.NewLine & "4. Έγινε μια πρώτη αναφορά στον πίνακα segment, έγιναν προσθήκες που μου έδωσε ο Κώστας Αντωνίου και η αναφορά στο mail που στάλθηκε το 26.04.2024 είχε να κάνει με το γεγονός της προσθήκης μιας καινούριας φόρμας, κατά την οποία οι χρήστες θα φτιάχνουν το segmentation για κάθε μία εγγραφή που έχει περαστεί στο σύστημα." & Environment.NewLine & Environment.NewLine & Environment.NewLine & Environment.NewLine})
        ' This entry uses a multi-line string literal, so the leading spaces and bullet characters
        ' on its continuation lines become part of the text and appear as indentation in the
        ' details pane. Reformatting the source indentation changes what the user sees.
        VaultItems.Add(New VersionVaultItemClass With {.VersionNo = "2.0.0.11", .ReleaseDate = New Date(2026, 5, 14), .Title = "Δημιουργια Segmentation Form. ", .Description = "Η φόρμα Segmentation δημιουργήθηκε με σκοπό τον έλεγχο της ορθότητας των εγγραφών Make και Range σε σχέση με τον πίνακα Segment. Ο χρήστης, επιλέγοντας συγκεκριμένο χρονικό διάστημα ημερομηνιών, μπορεί να εντοπίσει εγγραφές για τις οποίες δεν υπάρχει αντιστοίχιση στον πίνακα SegmentTable." & Environment.NewLine & Environment.NewLine & "Σε περιπτώσεις όπου δεν εντοπίζεται αντιστοίχιση, παρέχεται η δυνατότητα είτε:
                            • να πραγματοποιηθούν οι απαραίτητες διορθώσεις στα δεδομένα του πίνακα REF μέσω της ίδιας της φόρμας,
                            είτε
                            • να προστεθεί νέα εγγραφή στον πίνακα SegmentTable, εφόσον πρόκειται για νέο προϊόν ή νέα έκδοση οχήματος που δεν έχει ακόμη καταχωρηθεί.
                            Η διαδικασία περιλαμβάνει επίσης:
                                • αυτόματη ανάδειξη προβληματικών εγγραφών,
                                • προτάσεις αντιστοίχισης βάσει similarity scoring,
                                • δυνατότητα άμεσης αναζήτησης μέσω Google,
                                • καθώς και οπτική επισήμανση των τροποποιημένων τιμών.

                            Σήμερα, 14/05/2026, παραδίδεται η πρώτη ολοκληρωμένη έκδοση της λειτουργίας ελέγχου και διόρθωσης Segmentation, με στόχο τη διασφάλιση της ορθής και αξιόπιστης λειτουργίας του πίνακα SegmentTable." & Environment.NewLine & Environment.NewLine})
        VaultItems.Add(New VersionVaultItemClass With {.VersionNo = "2.0.0.12", .ReleaseDate = New Date(2026, 5, 25), .Title = "Ποικιλία αλλαγών σε πολλάπλές φόρμες. ", .Description = "1. Διερεύνηση της διαδικασίας ανίχνευσης της σελίδας του WebΤAO κατά την εκκίνηση των συσχετίσεων και αφαίρεση την διααδικασίας. Παρατηρήθηκε ότι, σε περίπτωση που η σελίδα δεν είναι διαθέσιμη ή παρουσιάζει πρόβλημα απόκρισης, προκαλείται καθυστέρηση στη φόρτωση της φόρμας" & Environment.NewLine & Environment.NewLine & "2. Αλλαγή της έκδοσης εξαγωγής των αρχείων σε Excel, μιας και η προηγούμενη έκδοση 773 δημιουργούσε προβλήματα. Αναβαθμιστήκαμε στην 801." & Environment.NewLine & Environment.NewLine & "3. Στην παρούσα έκδοση παραδίδεται η νέα διαδικασία υλοποίησης του segmentation, καθώς ο σχετικός κώδικας είχε ήδη ολοκληρωθεί και αναμενόταν από τους συνεργάτες του γραφείου ο ορισμός της πρώτης παρουσίασης.Παρόλα αυτά, η έκδοση που παραδίδεται στο παρόν στάδιο αποτελεί το προοίμιο και το αρχικό στάδιο μετάβασης, με σκοπό τη σταδιακή εξοικείωση των χρηστών και την ομαλή ενσωμάτωση της νέας λειτουργικότητας του segmentation στην καθημερινή διαδικασία εργασίας." & Environment.NewLine & Environment.NewLine & Environment.NewLine & Environment.NewLine})

        ' OrderByDescending returns a new list, so the result must be assigned back to the field.
        ' The sort is stable, so two entries with the same ReleaseDate keep the order in which
        ' they were added.
        VaultItems = VaultItems.OrderByDescending(Function(x) x.ReleaseDate).ToList()

    End Sub

    ''' <summary>
    ''' Can also fire while DataSource is being reset or assigned, not only on user clicks. That is
    ''' why the selected item is checked rather than assumed to exist.
    ''' </summary>
    Private Sub lstVersions_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstVersions.SelectedIndexChanged
        ' TryCast yields Nothing instead of throwing when nothing is selected or the item is not a
        ' release entry; both cases fall into the branch that clears the pane.
        Dim item = TryCast(lstVersions.SelectedItem, VersionVaultItemClass)

        If item Is Nothing Then
            rtbVersionDetails.Clear()
            Exit Sub
        End If

        ' Replaces the whole text on each selection, so no detail from a previous release lingers.
        ' In the date format, "/" is the culture's date separator placeholder, so some regional
        ' settings display a different separator.
        rtbVersionDetails.Text =
            "Version: " & item.VersionNo & Environment.NewLine &
            "Date: " & item.ReleaseDate.ToString("dd/MM/yyyy") & Environment.NewLine &
            "Title: " & item.Title & Environment.NewLine & Environment.NewLine &
            item.Description
    End Sub

    ''' <summary>
    ''' Closing the form ends the dialog. Nothing is saved, since the release list is rebuilt from
    ''' code on every load.
    ''' </summary>
    Private Sub ExitToolTipButton_Click(sender As Object, e As EventArgs) Handles ExitToolTipButton.Click
        Me.Close()
    End Sub
End Class
