' Fills a fixed, numbered set of dropdown value lists by repeating one pattern: set the list
' number, write that list's text entries into a shared string buffer from index 0 upward, pass the
' number, the buffer and DataType.DT_String to LoadComboBoxStaticArray, then wipe the buffer. The
' lists are loaded in ascending order from 1 to 144, and each number is used once. One 51-slot
' buffer serves every list, so clearing it after each call keeps a short list from inheriting the
' tail of a longer one loaded before it. The method takes no arguments and is a shared member, so
' it can run without an instance of swglobals.
Option Explicit On
Imports System
Imports System.Data.SqlClient
Imports System.Drawing.Color
Imports System.IO
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.Devices
Imports sharplibrary.clsLibrarySpecifics
Imports System.Convert
Imports System.Math
Imports melralin.solutions.globals.swglobals

Partial Public Class swglobals
    ''' <summary>
    ''' Runs straight through with no branches, loops or error handling. Its only work outside its
    ''' own locals is the 144 calls to LoadComboBoxStaticArray, so each list's number and contents
    ''' are fixed by the blocks below. To add a list, copy one block, give it the next unused
    ''' number, write its entries from slot 0 with no gaps, and keep the Clear call after the load.
    ''' </summary>
    Public Shared Function LoadComboBoxStaticValues()
        ' The upper bound is 50, so the buffer has 51 slots, indices 0 to 50. The longest list,
        ' number 86, fills indices 0 to 48. An entry written at index 51 or higher throws
        ' IndexOutOfRangeException unless this bound is raised. Slots a list does not write stay
        ' Nothing, so with contiguous filling a list's length is one more than its highest
        ' assigned index.
        Dim a_strInput(50) As String
        ' Holds the number of the block being loaded. Only the LoadComboBoxStaticArray call reads
        ' it, so it must be set before that call, though not necessarily before the entries are
        ' written, as list 131 shows.
        Dim l_intCtr As Integer

        'SECTION ONE (1) *******************************************************************
        'l_intCtr == 3 - Tspine Lists (With A T Prefix)
        'l_intCtr == 4 - One Increment With Pt to Pt Lists
        'l_intCtr == 5 - Cervcial, Thoracic and Lumbar Combined Lists
        'l_intCtr == 6 - Lumbar or Thoracic Lists
        'l_intCtr == 7 - One Increment (No Pt to Pt) Lists
        'l_intCtr == 8 - Point Lists
        'l_intCtr == 9 - Ethnicity Lists with Asian and Black Subset
        'l_intCtr == 10 - Marital Status Lists
        'l_intCtr == 11 - Employee Status Lists
        'l_intCtr == 12 - Negative Lists (Drinks)
        'l_intCtr == 13 - Activity Lists
        'l_intCtr == 14 - Time Lists (In Terms of Breaks)
        'l_intCtr == 15 - Visit Frequency Lists
        'l_intCtr == 16 - Appointment Time Lists
        'l_intCtr == 17 - Appointment Length Lists
        'l_intCtr == 18 - Severity Lists
        'l_intCtr == 19 - Foot Deformity Lists
        'l_intCtr == 20 - Procedures Lists (Office Procedures)
        'l_intCtr == 21 - Spine Location lists
        'l_intCtr == 22 - Onset lists
        'l_intCtr == 23 - Symptoms lists
        'l_intCtr == 24 - Symptom & Complaints Severity lists
        'l_intCtr == 25 - Exam Cervical Findings lists
        'l_intCtr == 26 - Negative Lists (Packs)
        'l_intCtr == 27 - Negative Lists (Hours)
        'l_intCtr == 28 - Anterior/Posterior lists
        'l_intCtr == 29 - Condition related to lists
        'l_intCtr == 30 - Exam lists
        'l_intCtr == 31 - Peripheral Pulses Lists
        'l_intCtr == 32 - Patient Status Filter
        'l_intCtr == 33 - Dr Log Filter
        'l_intCtr == 34 - Pain Grades 
        'l_intCtr == 35 - Future Appointments
        'l_intCtr == 36 - PMS Selection Dropdowns
        'l_intCtr == 37 - PMS Selection Dropdowns - ADS Server
        'l_intCtr == 38 - Letter Template Selection
        
        l_intCtr = 1
        ' List 1 has four body-build entries in slots 0 to 3. Slots 4 to 50 still hold Nothing
        ' from the declaration.
        a_strInput(0) = "Underweight" : a_strInput(1) = "Normal" : a_strInput(2) = "Robust" : a_strInput(3) = "Overweight"
        ' Every call passes the whole 51-slot buffer, filled and empty slots alike, together with
        ' the current number and the same DataType.DT_String flag used throughout this method.
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        ' Clear is Array's shared method reached through the instance. With start 0 and length
        ' a_strInput.Length (51), it resets every slot to Nothing. Without it, a shorter list
        ' loaded after a longer one would keep the old entries in the slots it does not overwrite;
        ' list 6 after list 5 is the clearest case.
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 2
        ' List 2 has six attitude or orientation words in slots 0 to 5, spelled exactly as
        ' written, including NonOrientated as one word.
        a_strInput(0) = "Alert" : a_strInput(1) = "Apprehensive" : a_strInput(2) = "Cooperative" : a_strInput(3) = "Orientated" : a_strInput(4) = "NonOrientated" : a_strInput(5) = "Antagonistic"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 3
        ' List 3 runs from T1 to T12, twelve entries in slots 0 to 11. The split over two lines is
        ' only layout; all twelve go into one list.
        a_strInput(0) = "T1" : a_strInput(1) = "T2" : a_strInput(2) = "T3" : a_strInput(3) = "T4" : a_strInput(4) = "T5" : a_strInput(5) = "T6" : a_strInput(6) = "T7" : a_strInput(7) = "T8" : a_strInput(8) = "T9" : a_strInput(9) = "T10"
        a_strInput(10) = "T11" : a_strInput(11) = "T12"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 4
        ' List 4 holds 1.0 to 2.5 in steps of 0.1, written as text with one decimal place. Slot i
        ' holds 1.0 + i/10, so slot 15 holds 2.5 and the list has sixteen entries.
        a_strInput(0) = "1.0" : a_strInput(1) = "1.1" : a_strInput(2) = "1.2" : a_strInput(3) = "1.3" : a_strInput(4) = "1.4" : a_strInput(5) = "1.5" : a_strInput(6) = "1.6" : a_strInput(7) = "1.7" : a_strInput(8) = "1.8" : a_strInput(9) = "1.9"
        a_strInput(10) = "2.0" : a_strInput(11) = "2.1" : a_strInput(12) = "2.2" : a_strInput(13) = "2.3" : a_strInput(14) = "2.4" : a_strInput(15) = "2.5"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 5
        ' List 5 has seven C entries, twelve T entries, five L entries and two S entries, 26 in
        ' all in slots 0 to 25, continued over the next three lines.
        a_strInput(0) = "C1" : a_strInput(1) = "C2" : a_strInput(2) = "C3" : a_strInput(3) = "C4" : a_strInput(4) = "C5" : a_strInput(5) = "C6" : a_strInput(6) = "C7" : a_strInput(7) = "T1" : a_strInput(8) = "T2" : a_strInput(9) = "T3"
        a_strInput(10) = "T4" : a_strInput(11) = "T5" : a_strInput(12) = "T6" : a_strInput(13) = "T7" : a_strInput(14) = "T8" : a_strInput(15) = "T9" : a_strInput(16) = "T10" : a_strInput(17) = "T11" : a_strInput(18) = "T12"
        a_strInput(19) = "L1" : a_strInput(20) = "L2" : a_strInput(21) = "L3" : a_strInput(22) = "L4" : a_strInput(23) = "L5"
        a_strInput(24) = "S1" : a_strInput(25) = "S2"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 6
        ' List 6 holds only L1 to L5 in slots 0 to 4. Without the Clear after list 5, slots 5 to
        ' 25 would still hold C6 through S2 and would be passed along with this list.
        a_strInput(0) = "L1" : a_strInput(1) = "L2" : a_strInput(2) = "L3" : a_strInput(3) = "L4" : a_strInput(4) = "L5"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 7
        ' List 7 holds the whole numbers 1 to 7 as text, with slot i holding i + 1.
        a_strInput(0) = "1" : a_strInput(1) = "2" : a_strInput(2) = "3" : a_strInput(3) = "4" : a_strInput(4) = "5" : a_strInput(5) = "6" : a_strInput(6) = "7"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 8
        ' List 8 holds half steps from 0 to 11.5 as text, with slot i holding i/2, so slot 23
        ' holds 11.5 and the list has 24 entries. The first half value is written .5 with no
        ' leading zero, while later ones read 1.5, 2.5 and so on.
        a_strInput(0) = "0" : a_strInput(1) = ".5" : a_strInput(2) = "1" : a_strInput(3) = "1.5" : a_strInput(4) = "2" : a_strInput(5) = "2.5" : a_strInput(6) = "3" : a_strInput(7) = "3.5"
        a_strInput(8) = "4" : a_strInput(9) = "4.5" : a_strInput(10) = "5" : a_strInput(11) = "5.5" : a_strInput(12) = "6" : a_strInput(13) = "6.5" : a_strInput(14) = "7"
        a_strInput(15) = "7.5" : a_strInput(16) = "8" : a_strInput(17) = "8.5" : a_strInput(18) = "9" : a_strInput(19) = "9.5" : a_strInput(20) = "10" : a_strInput(21) = "10.5" : a_strInput(22) = "11" : a_strInput(23) = "11.5"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 9
        ' List 9 has eight ethnicity or race entries over two lines in slots 0 to 7, including a
        ' declined-to-specify choice in slot 5.
        a_strInput(0) = "American Indian or Alaska Native" : a_strInput(1) = "Asian" : a_strInput(2) = "Black or African American" : a_strInput(3) = "Native Hawaiian or Other Pacific Islander"
        a_strInput(4) = "White" : a_strInput(5) = "Declined to specify" : a_strInput(6) = "Caucasian" : a_strInput(7) = "Hispanic"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 10
        ' List 10 has six marital-status entries in slots 0 to 5, with separate Widow and Widower
        ' entries.
        a_strInput(0) = "Single" : a_strInput(1) = "Married" : a_strInput(2) = "Divorced" : a_strInput(3) = "Separated" : a_strInput(4) = "Widow" : a_strInput(5) = "Widower"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 11
        ' List 11 has two status words, Active and InActive, with that exact capitalisation.
        a_strInput(0) = "Active" : a_strInput(1) = "InActive"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 12
        ' List 12 runs from less than 1 drink through 10 drinks, then more than 10 drinks, twelve
        ' entries in slots 0 to 11. Lists 26 and 27 use the same twelve-step shape for packs and
        ' hours.
        a_strInput(0) = "less than 1 drink" : a_strInput(1) = "1 drink" : a_strInput(2) = "2 drinks" : a_strInput(3) = "3 drinks" : a_strInput(4) = "4 drinks" : a_strInput(5) = "5 drinks"
        a_strInput(6) = "6 drinks" : a_strInput(7) = "7 drinks" : a_strInput(8) = "8 drinks" : a_strInput(9) = "9 drinks" : a_strInput(10) = "10 drinks" : a_strInput(11) = "more than 10 drinks"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 13
        ' List 13 has four activity levels from None to Strenuous. List 60 repeats them with an s_
        ' prefix.
        a_strInput(0) = "None" : a_strInput(1) = "Light" : a_strInput(2) = "Moderate" : a_strInput(3) = "Strenuous"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 14
        ' List 14 has four posture or labour entries, from Sitting to Heavy Labor.
        a_strInput(0) = "Sitting" : a_strInput(1) = "Standing" : a_strInput(2) = "Light Labor" : a_strInput(3) = "Heavy Labor"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 15
        ' List 15 has four frequency phrases. The last three end in Per with no unit after it.
        a_strInput(0) = "Once" : a_strInput(1) = "Once Per" : a_strInput(2) = "Twice Per" : a_strInput(3) = "Three Times Per"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 16
        ' List 16 has seven timing phrases. The last one, Every, also has no following unit.
        a_strInput(0) = "Bi-Weekly" : a_strInput(1) = "Morning" : a_strInput(2) = "Afternoon" : a_strInput(3) = "Evening" : a_strInput(4) = "on a PRN basis" : a_strInput(5) = "as needed" : a_strInput(6) = "Every"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 17
        ' List 17 has eight durations written as "for N minutes": 5 to 30 in steps of 5, then 45
        ' and 60.
        a_strInput(0) = "for 5 minutes" : a_strInput(1) = "for 10 minutes" : a_strInput(2) = "for 15 minutes" : a_strInput(3) = "for 20 minutes" : a_strInput(4) = "for 25 minutes" : a_strInput(5) = "for 30 minutes" : a_strInput(6) = "for 45 minutes" : a_strInput(7) = "for 60 minutes"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 18
        ' List 18 has five answers, No first and Yes last, with three graded steps between them.
        a_strInput(0) = "No" : a_strInput(1) = "Mild" : a_strInput(2) = "Moderate" : a_strInput(3) = "Significant" : a_strInput(4) = "Yes"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 19
        ' List 19 has nine foot-position entries: Normal, three graded supinated entries, three
        ' graded pronated entries, and then the ungraded Pronated and Supinated in slots 7 and 8.
        a_strInput(0) = "Normal" : a_strInput(1) = "Mildly Supinated" : a_strInput(2) = "Moderately Supinated" : a_strInput(3) = "Severely Supinated" : a_strInput(4) = "Mildly Pronated" : a_strInput(5) = "Moderately Pronated" : a_strInput(6) = "Severely Pronated" : a_strInput(7) = "Pronated" : a_strInput(8) = "Supinated"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 20
        ' List 20 has three procedure groups.
        a_strInput(0) = "Adjustments" : a_strInput(1) = "Adjunctive Therapy" : a_strInput(2) = "Rehabilitation"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 21
        ' List 21 has five spine region names, with Other in slot 4.
        a_strInput(0) = "Cervical" : a_strInput(1) = "Thoracic" : a_strInput(2) = "Lumbar" : a_strInput(3) = "Sacrum" : a_strInput(4) = "Other"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 22
        ' List 22 has seven symptom-description headings in slots 0 to 6, stored with the spelling
        ' shown.
        a_strInput(0) = "Pallative" : a_strInput(1) = "Provocative" : a_strInput(2) = "Quality" : a_strInput(3) = "Radiating" : a_strInput(4) = "Timing" : a_strInput(5) = "Side Effects" : a_strInput(6) = "Specifics"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 23
        ' List 23 has ten symptom words. The last two, Symptom and Condition, are the general
        ' terms.
        a_strInput(0) = "Pain" : a_strInput(1) = "Numbness" : a_strInput(2) = "Muscle Spasms" : a_strInput(3) = "Tingling" : a_strInput(4) = "Burning" : a_strInput(5) = "Tightness" : a_strInput(6) = "Weakness" : a_strInput(7) = "Aching" : a_strInput(8) = "Symptom" : a_strInput(9) = "Condition"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        'Complaint List is Value 24
        l_intCtr = 24
        ' List 24 has three severity words in rising order.
        a_strInput(0) = "Mild" : a_strInput(1) = "Moderate" : a_strInput(2) = "Severe"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        'Exam Cervical List is Value 25
        l_intCtr = 25
        ' List 25 holds C1 to C7 only, the same seven entries that open list 5.
        a_strInput(0) = "C1" : a_strInput(1) = "C2" : a_strInput(2) = "C3" : a_strInput(3) = "C4" : a_strInput(4) = "C5" : a_strInput(5) = "C6" : a_strInput(6) = "C7"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 26
        ' List 26 has twelve pack counts in the same shape as list 12.
        a_strInput(0) = "less than 1 pack" : a_strInput(1) = "1 pack" : a_strInput(2) = "2 packs" : a_strInput(3) = "3 packs" : a_strInput(4) = "4 packs" : a_strInput(5) = "5 packs" : a_strInput(6) = "6 packs" : a_strInput(7) = "7 packs" : a_strInput(8) = "8 packs" : a_strInput(9) = "9 packs" : a_strInput(10) = "10 packs" : a_strInput(11) = "more than 10 packs"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 27
        ' List 27 has twelve hour counts in the same shape as list 12.
        a_strInput(0) = "less than 1 hour" : a_strInput(1) = "1 hour" : a_strInput(2) = "2 hours" : a_strInput(3) = "3 hours" : a_strInput(4) = "4 hours" : a_strInput(5) = "5 hours" : a_strInput(6) = "6 hours" : a_strInput(7) = "7 hours" : a_strInput(8) = "8 hours" : a_strInput(9) = "9 hours" : a_strInput(10) = "10 hours" : a_strInput(11) = "more than 10 hours"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 28
        ' List 28 has seven direction or side terms, two plain words followed by five anatomical
        ' ones.
        a_strInput(0) = "Front" : a_strInput(1) = "Back" : a_strInput(2) = "Anterior" : a_strInput(3) = "Posterior" : a_strInput(4) = "Interior" : a_strInput(5) = "Medial" : a_strInput(6) = "Lateral"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 29
        ' List 29 has five cause entries. The last one joins the first two with a slash.
        a_strInput(0) = "Auto Accident" : a_strInput(1) = "Workers Comp" : a_strInput(2) = "Other Accident" : a_strInput(3) = "Symptoms Onset" : a_strInput(4) = "Auto/Workers Comp"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 30
        ' List 30 has three examination types in visit order: initial, re-examination and final.
        a_strInput(0) = "Initial Examination" : a_strInput(1) = "Re-Examination" : a_strInput(2) = "Final Examination"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 31
        ' List 31 opens with Within Normal Limits, followed by three graded decreased and three
        ' graded increased entries, seven in all.
        a_strInput(0) = "Within Normal Limits" : a_strInput(1) = "Mildly Decreased" : a_strInput(2) = "Moderately Decreased" : a_strInput(3) = "Severely Decreased" : a_strInput(4) = "Mildly Increased" : a_strInput(5) = "Moderately Increased" : a_strInput(6) = "Severely Increased"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 32
        ' List 32 has three patient filter choices that widen or narrow by active status.
        a_strInput(0) = "Active Patients" : a_strInput(1) = "Include InActive" : a_strInput(2) = "InActive Only"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 33
        ' List 33 has five note-section headings. The fifth contains an apostrophe.
        a_strInput(0) = "Subjective" : a_strInput(1) = "Objective" : a_strInput(2) = "Assessment" : a_strInput(3) = "Plan" : a_strInput(4) = "Today's Treatments"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 34
        ' List 34 has grades 1 to 4, each stored with its parentheses as part of the string.
        a_strInput(0) = "(Grade 1)" : a_strInput(1) = "(Grade 2)" : a_strInput(2) = "(Grade 3)" : a_strInput(3) = "(Grade 4)"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 35
        ' List 35 has five repeat rules. Three of them contain a literal question mark, stored as
        ' part of the text.
        a_strInput(0) = "Next Time" : a_strInput(1) = "Every Time" : a_strInput(2) = "Every ? Visits" : a_strInput(3) = "After ? Date" : a_strInput(4) = "Between ? Dates"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 36
        ' List 36 has eight system names, with Generic in slot 7.
        a_strInput(0) = "Eclipse" : a_strInput(1) = "InPhase" : a_strInput(2) = "PMP" : a_strInput(3) = "LinkRunner" : a_strInput(4) = "Medisoft" : a_strInput(5) = "EzBis" : a_strInput(6) = "Chiro8000" : a_strInput(7) = "Generic"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 37
        ' List 37 has two server selector strings, written in upper case with underscores.
        a_strInput(0) = "ADS_LOCAL_SERVER" : a_strInput(1) = "ADS_REMOTE_SERVER"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 38
        ' List 38 has four entries numbered 1 to 4.
        a_strInput(0) = "Protocol 1" : a_strInput(1) = "Protocol 2" : a_strInput(2) = "Protocol 3" : a_strInput(3) = "Protocol 4"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 39
        ' List 39 has 41 exam-section names written over seven lines in slots 0 to 40, making it
        ' the second longest list. Its entries must stay contiguous, because a skipped index would
        ' leave a Nothing slot inside the list.
        a_strInput(0) = "Vital Signs" : a_strInput(1) = "Posture Station" : a_strInput(2) = "ROM Cervical" : a_strInput(3) = "ROM Dorsal" : a_strInput(4) = "ROM Lumbar" : a_strInput(5) = "ROM Shoulder" : a_strInput(6) = "ROM Elbow" : a_strInput(7) = "ROM Knee" : a_strInput(8) = "ROM Wrist" : a_strInput(9) = "ROM Hip" : a_strInput(10) = "ROM Ankle/Foot"
        a_strInput(11) = "Neuro Reflexes" : a_strInput(12) = "Cranial Nerves" : a_strInput(13) = "Demeratomes" : a_strInput(14) = "Cerebellar" : a_strInput(15) = "Head And TMJ"
        a_strInput(16) = "Cervical" : a_strInput(17) = "Thoracic Outlet" : a_strInput(18) = "Thoracic Spine" : a_strInput(19) = "Lumbar" : a_strInput(20) = "Sacroiliac"
        a_strInput(21) = "Shoulder" : a_strInput(22) = "Elbow" : a_strInput(23) = "Wrist" : a_strInput(24) = "Knee" : a_strInput(25) = "Foot"
        a_strInput(26) = "UE Muscle Testing" : a_strInput(27) = "LE Muscle Testing" : a_strInput(28) = "Pulses" : a_strInput(29) = "Diagnosis" : a_strInput(30) = "Plan (Exam)"
        a_strInput(31) = "Diagnostic Requests" : a_strInput(32) = "Review Of Systems" : a_strInput(33) = "XRay Findings" : a_strInput(34) = "Prognosis" : a_strInput(35) = "Narrative Introduction"
        a_strInput(36) = "Narrative Ending" : a_strInput(37) = "Today's Treatments" : a_strInput(38) = "Chief Complaints" : a_strInput(39) = "History" : a_strInput(40) = "Social History"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 40
        ' List 40 has five compression names, including Auto and None.
        a_strInput(0) = "CcittFax" : a_strInput(1) = "LZW" : a_strInput(2) = "JPEG" : a_strInput(3) = "Auto" : a_strInput(4) = "None"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 41
        ' List 41 has two image file formats.
        a_strInput(0) = "JPG" : a_strInput(1) = "TIFF"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 42
        ' List 42 has four unit names that mix weight and time units.
        a_strInput(0) = "lbs" : a_strInput(1) = "kgs" : a_strInput(2) = "seconds" : a_strInput(3) = "grams"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 43
        ' List 43 has period units, each written with an optional plural as (s).
        a_strInput(0) = "week(s)" : a_strInput(1) = "month(s)" : a_strInput(2) = "year(s)"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 44
        ' List 44 has eight smoking-status entries over two lines.
        a_strInput(0) = "Current every day smoker" : a_strInput(1) = "Current some day smoker" : a_strInput(2) = "Former smoker" : a_strInput(3) = "Never smoker"
        a_strInput(4) = "Smoker, current status unknown" : a_strInput(5) = "Unknown if ever smoked" : a_strInput(6) = "Heavy tobacco smoker" : a_strInput(7) = "Light tobacco smoker"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 45
        ' List 45 keeps the first four entries of list 44 and then its last two, Heavy and Light
        ' tobacco smoker. It leaves out the two unknown-status entries, so only slots 0 to 5 are
        ' used.
        a_strInput(0) = "Current every day smoker" : a_strInput(1) = "Current some day smoker" : a_strInput(2) = "Former smoker" : a_strInput(3) = "Never smoker"
        a_strInput(4) = "Heavy tobacco smoker" : a_strInput(5) = "Light tobacco smoker"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 46
        ' List 46 has four comparison phrases, with Between first.
        a_strInput(0) = "Between" : a_strInput(1) = "Greater than or equal to" : a_strInput(2) = "Less than or equal to" : a_strInput(3) = "Equal to"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 47
        ' List 47 has five exclusion reasons. Three are variants of physical exam not done, each
        ' naming a different reason.
        a_strInput(0) = "Terminal illness" : a_strInput(1) = "Pregnacy" : a_strInput(2) = "Physical exam not done: patient reason" : a_strInput(3) = "Physical exam not done: medical reason" : a_strInput(4) = "Physical exam not done: system reason"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 48
        ' List 48 has five influenza medication-not-done reasons over two lines, each beginning
        ' with the same prefix.
        a_strInput(0) = "Medication not done: influenza immunization contraindication" : a_strInput(1) = "Medication not done: influenza immunization declined" : a_strInput(2) = "Medication not done: influenza vaccine for patient reason"
        a_strInput(3) = "Medication not done: influenza vaccine for medical reason" : a_strInput(4) = "Medication not done: influenza vaccine for system reason"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 49
        ' List 49 has six contact methods, with Declined in slot 5.
        a_strInput(0) = "Phone" : a_strInput(1) = "Email" : a_strInput(2) = "Text" : a_strInput(3) = "Fax" : a_strInput(4) = "Postal mail" : a_strInput(5) = "Declined"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        'Options Frame List is Value 50
        l_intCtr = 50
        ' Lists 50 and 51 each pair an item with its negative form, written with a leading No.
        a_strInput(0) = "Medication Reconciliation" : a_strInput(1) = "No Medication Reconciliation"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 51
        ' List 51 follows the same two-entry pattern as list 50.
        a_strInput(0) = "Summary of care provided" : a_strInput(1) = "No Summary of care provided"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        'Font Size List is Value 52
        l_intCtr = 52
        ' List 52 has four size names in the order Normal, Medium, Small, Large, so a slot number
        ' does not rank size.
        a_strInput(0) = "Normal" : a_strInput(1) = "Medium" : a_strInput(2) = "Small" : a_strInput(3) = "Large"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        'Insurance Filing List is Value 53
        l_intCtr = 53
        ' List 53 has three categories, with Other last.
        a_strInput(0) = "Billing" : a_strInput(1) = "Credit" : a_strInput(2) = "Other"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        'Future Appointments List is Value 54
        l_intCtr = 54
        ' List 54 has three appointment ranges. The first two both include today, and the third
        ' covers all appointments.
        a_strInput(0) = "Future Appointments (Includes Today)" : a_strInput(1) = "Prior Appointments (Includes Today)" : a_strInput(2) = "All Appointments"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        'Document Status Listing is Value 55
        l_intCtr = 55
        ' List 55 holds Pending and Completed. List 67 loads the same two strings under its own
        ' number.
        a_strInput(0) = "Pending" : a_strInput(1) = "Completed"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        'Negative Lists is Value 56
        l_intCtr = 56
        ' List 56 holds the twelve drink entries of list 12, each prefixed with s_. List 59 loads
        ' the same twelve strings again.
        a_strInput(0) = "s_less than 1 drink" : a_strInput(1) = "s_1 drink" : a_strInput(2) = "s_2 drinks" : a_strInput(3) = "s_3 drinks" : a_strInput(4) = "s_4 drinks" : a_strInput(5) = "s_5 drinks"
        a_strInput(6) = "s_6 drinks" : a_strInput(7) = "s_7 drinks" : a_strInput(8) = "s_8 drinks" : a_strInput(9) = "s_9 drinks" : a_strInput(10) = "s_10 drinks" : a_strInput(11) = "s_more than 10 drinks"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 57
        ' List 57 holds the eight smoking entries of list 44, each prefixed with s_.
        a_strInput(0) = "s_Current every day smoker" : a_strInput(1) = "s_Current some day smoker" : a_strInput(2) = "s_Former smoker" : a_strInput(3) = "s_Never smoker"
        a_strInput(4) = "s_Smoker, current status unknown" : a_strInput(5) = "s_Unknown if ever smoked" : a_strInput(6) = "s_Heavy tobacco smoker" : a_strInput(7) = "s_Light tobacco smoker"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 58
        ' List 58 holds the pack entries of list 26, each prefixed with s_.
        a_strInput(0) = "s_less than 1 pack" : a_strInput(1) = "s_1 pack" : a_strInput(2) = "s_2 packs" : a_strInput(3) = "s_3 packs" : a_strInput(4) = "s_4 packs" : a_strInput(5) = "s_5 packs" : a_strInput(6) = "s_6 packs" : a_strInput(7) = "s_7 packs" : a_strInput(8) = "s_8 packs" : a_strInput(9) = "s_9 packs" : a_strInput(10) = "s_10 packs" : a_strInput(11) = "s_more than 10 packs"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 59
        ' List 59 repeats the text of list 56 exactly, under number 59.
        a_strInput(0) = "s_less than 1 drink" : a_strInput(1) = "s_1 drink" : a_strInput(2) = "s_2 drinks" : a_strInput(3) = "s_3 drinks" : a_strInput(4) = "s_4 drinks" : a_strInput(5) = "s_5 drinks"
        a_strInput(6) = "s_6 drinks" : a_strInput(7) = "s_7 drinks" : a_strInput(8) = "s_8 drinks" : a_strInput(9) = "s_9 drinks" : a_strInput(10) = "s_10 drinks" : a_strInput(11) = "s_more than 10 drinks"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 60
        ' List 60 holds list 13's four activity levels, each prefixed with s_.
        a_strInput(0) = "s_None" : a_strInput(1) = "s_Light" : a_strInput(2) = "s_Moderate" : a_strInput(3) = "s_Strenuous"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 61
        ' List 61 holds list 27's twelve hour counts, each prefixed with s_.
        a_strInput(0) = "s_less than 1 hour" : a_strInput(1) = "s_1 hour" : a_strInput(2) = "s_2 hours" : a_strInput(3) = "s_3 hours" : a_strInput(4) = "s_4 hours" : a_strInput(5) = "s_5 hours" : a_strInput(6) = "s_6 hours" : a_strInput(7) = "s_7 hours" : a_strInput(8) = "s_8 hours" : a_strInput(9) = "s_9 hours" : a_strInput(10) = "s_10 hours" : a_strInput(11) = "s_more than 10 hours"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 62
        ' List 62 has two direction phrases.
        a_strInput(0) = "to the left" : a_strInput(1) = "to the right"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 63
        ' List 63 has two entries, Patient and Administration.
        a_strInput(0) = "Patient" : a_strInput(1) = "Administration"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 64
        ' List 64 has two outcome words.
        a_strInput(0) = "Accepted" : a_strInput(1) = "Denied"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 65
        ' List 65 has Patient and a combined entry with a slash.
        a_strInput(0) = "Patient" : a_strInput(1) = "Provider/Organization"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 66
        ' List 66 has three code-system abbreviations in upper case.
        a_strInput(0) = "CPT" : a_strInput(1) = "LOINC" : a_strInput(2) = "SNOMED"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 67
        ' List 67 repeats list 55's two entries.
        a_strInput(0) = "Pending" : a_strInput(1) = "Completed"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        'Status valueSet used for Problem, Medication, Allergy, Procedure
        l_intCtr = 68
        ' List 68 has seven status values over two lines: six in alphabetical order, then Mistake
        ' in slot 6.
        a_strInput(0) = "Aborted" : a_strInput(1) = "Active" : a_strInput(2) = "Cancelled" : a_strInput(3) = "Completed"
        a_strInput(4) = "Held" : a_strInput(5) = "Suspended" : a_strInput(6) = "Mistake"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 69
        ' List 69 has five document types, with Other in slot 4.
        a_strInput(0) = "CCDA" : a_strInput(1) = "CCR" : a_strInput(2) = "CCD" : a_strInput(3) = "Lab Results" : a_strInput(4) = "Other"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 70
        ' List 70 has two numbered stages.
        a_strInput(0) = "Stage 1" : a_strInput(1) = "Stage 2"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 71
        ' List 71 begins with the same string as list 50's first entry, followed by a different
        ' second entry.
        a_strInput(0) = "Medication Reconciliation" : a_strInput(1) = "Transitioned or Referred"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 72
        ' List 72 has a performed or not performed pair.
        a_strInput(0) = "Performed" : a_strInput(1) = "Not Performed"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 73
        ' List 73 has four age ranges counted in days.
        a_strInput(0) = "Less Than 30 Days" : a_strInput(1) = "31 - 60 Days" : a_strInput(2) = "61 - 90 Days" : a_strInput(3) = "Greater Than 90 Days"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 74
        ' Lists 74 to 78 have two or three finding entries each, and each ends with Within Normal
        ' Limits as its last entry.
        a_strInput(0) = "Internal rotation" : a_strInput(1) = "External rotation" : a_strInput(2) = "Within Normal Limits"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 75
        ' List 75 has four entries. Two of them carry a direction in parentheses.
        a_strInput(0) = "Genu Varum (outward)" : a_strInput(1) = "Tibial Varum" : a_strInput(2) = "Genu Valgum (inward)" : a_strInput(3) = "Within Normal Limits"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 76
        ' List 76 has two functional alignment terms, followed by Within Normal Limits.
        a_strInput(0) = "Functional Valgus" : a_strInput(1) = "Functional Varus" : a_strInput(2) = "Within Normal Limits"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 77
        ' List 77 has Flexion and Extension, followed by Within Normal Limits.
        a_strInput(0) = "Flexion" : a_strInput(1) = "Extension" : a_strInput(2) = "Within Normal Limits"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 78
        ' List 78 has Varus and Valgus, followed by Within Normal Limits.
        a_strInput(0) = "Varus" : a_strInput(1) = "Valgus" : a_strInput(2) = "Within Normal Limits"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 79
        ' The indices here are written out of order, with slot 3 assigned before slot 2. The
        ' stored order is Low Arch, Medium Arch, Within Normal Limits, High Arch, because position
        ' follows the index and not the order of the assignments on the line.
        a_strInput(0) = "Low Arch" : a_strInput(1) = "Medium Arch" : a_strInput(3) = "High Arch" : a_strInput(2) = "Within Normal Limits"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 80
        ' List 80 has two entries, Low and Within Normal Limits.
        a_strInput(0) = "Low" : a_strInput(1) = "Within Normal Limits"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 81
        ' List 81 has three severity words, followed by Within Normal Limits in slot 3.
        a_strInput(0) = "Mild" : a_strInput(1) = "Moderate" : a_strInput(2) = "Severe" : a_strInput(3) = "Within Normal Limits"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 82
        ' List 82 has two replacement entries and a none-of-these entry.
        a_strInput(0) = "Knee replacement" : a_strInput(1) = "Hip replacement" : a_strInput(2) = "No knee or hip surgery"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 83
        ' List 83 has Low and High, followed by Within Normal Limits.
        a_strInput(0) = "Low" : a_strInput(1) = "High" : a_strInput(2) = "Within Normal Limits"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 84
        ' List 84 has Medial and Lateral, followed by Within Normal Limits.
        a_strInput(0) = "Medial" : a_strInput(1) = "Lateral" : a_strInput(2) = "Within Normal Limits"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 85
        ' List 85 has eleven footwear types over two lines in slots 0 to 10.
        a_strInput(0) = "Runner" : a_strInput(1) = "Dress" : a_strInput(2) = "Casual" : a_strInput(3) = "Boot" : a_strInput(4) = "Flats/Slipper" : a_strInput(5) = "Cleats"
        a_strInput(6) = "Hockey Skate" : a_strInput(7) = "Golf Shoe" : a_strInput(8) = "Work Boot" : a_strInput(9) = "Sandal" : a_strInput(10) = "Heels"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 86
        ' List 86 is the largest list: 49 entries from 1 to 25 in half steps over six lines. Slot
        ' i holds 1 + i/2, so slot 48 holds 25 and slots 49 and 50 stay Nothing. Only two more
        ' entries fit; a third would need index 51 and would throw.
        a_strInput(0) = "1" : a_strInput(1) = "1.5" : a_strInput(2) = "2" : a_strInput(3) = "2.5" : a_strInput(4) = "3" : a_strInput(5) = "3.5" : a_strInput(6) = "4" : a_strInput(7) = "4.5"
        a_strInput(8) = "5" : a_strInput(9) = "5.5" : a_strInput(10) = "6" : a_strInput(11) = "6.5" : a_strInput(12) = "7" : a_strInput(13) = "7.5" : a_strInput(14) = "8"
        a_strInput(15) = "8.5" : a_strInput(16) = "9" : a_strInput(17) = "9.5" : a_strInput(18) = "10" : a_strInput(19) = "10.5" : a_strInput(20) = "11" : a_strInput(21) = "11.5" : a_strInput(22) = "12" : a_strInput(23) = "12.5" : a_strInput(24) = "13"
        a_strInput(25) = "13.5" : a_strInput(26) = "14" : a_strInput(27) = "14.5" : a_strInput(28) = "15" : a_strInput(29) = "15.5" : a_strInput(30) = "16" : a_strInput(31) = "16.5" : a_strInput(32) = "17" : a_strInput(33) = "17.5"
        a_strInput(34) = "18" : a_strInput(35) = "18.5" : a_strInput(36) = "19" : a_strInput(37) = "19.5" : a_strInput(38) = "20" : a_strInput(39) = "20.5" : a_strInput(40) = "21"
        a_strInput(41) = "21.5" : a_strInput(42) = "22" : a_strInput(43) = "22.5" : a_strInput(44) = "23" : a_strInput(45) = "23.5" : a_strInput(46) = "24" : a_strInput(47) = "24.5" : a_strInput(48) = "25"

        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 87
        ' List 87 has two mobility findings, followed by Within Normal Limits.
        a_strInput(0) = "Hypermobile" : a_strInput(1) = "Limited/Restricted" : a_strInput(2) = "Within Normal Limits"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 88
        ' List 88 has four findings, followed by Within Normal Limits in slot 4.
        a_strInput(0) = "Plantar flexed" : a_strInput(1) = "Hypermobile" : a_strInput(2) = "Extended" : a_strInput(3) = "Rigid" : a_strInput(4) = "Within Normal Limits"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 89
        ' List 89 has three limitus entries, followed by Within Normal Limits.
        a_strInput(0) = "Limitus" : a_strInput(1) = "Rigidus" : a_strInput(2) = "Functional Hallux Limitus" : a_strInput(3) = "Within Normal Limits"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 90
        ' List 90 has a paid or not paid pair.
        a_strInput(0) = "Paid in full" : a_strInput(1) = "Not Paid in full"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 91
        ' List 91 has four relationship entries, with Other last.
        a_strInput(0) = "Self" : a_strInput(1) = "Spouse" : a_strInput(2) = "Child" : a_strInput(3) = "Other"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 92
        ' List 92 has nine payer entries. Other comes first here, and the last two are the
        ' three-letter strings shown.
        a_strInput(0) = "Other" : a_strInput(1) = "Group Health Plan" : a_strInput(2) = "Medicare" : a_strInput(3) = "Medicaid" : a_strInput(4) = "TriCare" : a_strInput(5) = "CHAMPVA" : a_strInput(6) = "FECA Black Lung" : a_strInput(7) = "AAA" : a_strInput(8) = "BBB"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 93
        ' List 93 has six pay-type rules. Two of them contain a literal percent sign, and one
        ' combines two rules with a plus.
        a_strInput(0) = "Copay" : a_strInput(1) = "Copay When Over" : a_strInput(2) = "Payer %" : a_strInput(3) = "Copay + Payer %" : a_strInput(4) = "Payer Fixed Amount" : a_strInput(5) = "Cash"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 94
        ' List 94 has eight date choices, with Blank last. Lists 95 to 99, 102, 103, 105 and 106
        ' also end with Blank.
        a_strInput(0) = "Accident Date" : a_strInput(1) = "Initial Treatment Date" : a_strInput(2) = "Latest Visit Date" : a_strInput(3) = "Last X-Ray Date" : a_strInput(4) = "First Visit Date" : a_strInput(5) = "Acute Manifestation Date" : a_strInput(6) = "Same or Similar Illness Date" : a_strInput(7) = "Blank"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 95
        ' List 95 has nine identifier types in slots 0 to 8.
        a_strInput(0) = "License No" : a_strInput(1) = "Provider Commercial Number" : a_strInput(2) = "Provider UPIN" : a_strInput(3) = "Practice NPI" : a_strInput(4) = "Provider Taxonomy Code" : a_strInput(5) = "Industrial Accident Number" : a_strInput(6) = "CLIA Number" : a_strInput(7) = "Location Number" : a_strInput(8) = "Blank"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 96
        ' List 96 has two identifier choices, followed by Blank.
        a_strInput(0) = "Provider NPI" : a_strInput(1) = "Practice NPI" : a_strInput(2) = "Blank"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 97
        ' List 97 has a single choice, followed by Blank.
        a_strInput(0) = "Primary Pointer" : a_strInput(1) = "Blank"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 98
        ' List 98 has eight identifier choices. List 99 repeats its first six and drops Location
        ' Number before Blank.
        a_strInput(0) = "Provider License" : a_strInput(1) = "Provider UPIN" : a_strInput(2) = "Provider NPI" : a_strInput(3) = "Provider Commercial Number" : a_strInput(4) = "Provider Taxonomy Code" : a_strInput(5) = "Practice NPI" : a_strInput(6) = "Location Number" : a_strInput(7) = "Blank"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 99
        ' List 99 has seven entries in slots 0 to 6.
        a_strInput(0) = "Provider License" : a_strInput(1) = "Provider UPIN" : a_strInput(2) = "Provider NPI" : a_strInput(3) = "Provider Commercial Number" : a_strInput(4) = "Provider Taxonomy Code" : a_strInput(5) = "Practice NPI" : a_strInput(6) = "Blank"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 100
        ' List 100 has four tax identifier choices and no Blank entry.
        a_strInput(0) = "Provider Tax ID" : a_strInput(1) = "Provider SSN" : a_strInput(2) = "Practice Tax ID" : a_strInput(3) = "Office Tax ID"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 101
        ' List 101 has a single entry in slot 0. Every other slot is Nothing after the previous
        ' Clear.
        a_strInput(0) = "Office Info"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 102
        ' List 102 has three identifier choices, followed by Blank.
        a_strInput(0) = "Provider NPI" : a_strInput(1) = "Practice NPI" : a_strInput(2) = "Office NPI" : a_strInput(3) = "Blank"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 103
        ' List 103 has seven identifier choices, followed by Blank in slot 7.
        a_strInput(0) = "License No" : a_strInput(1) = "Provider UPIN" : a_strInput(2) = "Provider Commercial Number" : a_strInput(3) = "Office Location Number" : a_strInput(4) = "Office CLIA Number" : a_strInput(5) = "Practice Location Number" : a_strInput(6) = "Practice CLIA Number" : a_strInput(7) = "Blank"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 104
        ' List 104 has five name-and-info combinations and no Blank entry.
        a_strInput(0) = "Provider Info" : a_strInput(1) = "Provider Name & Office Info" : a_strInput(2) = "Office Info" : a_strInput(3) = "Provider Name & Practice Info" : a_strInput(4) = "Practice Info"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 105
        ' List 105 has four identifier choices, followed by Blank.
        a_strInput(0) = "Provider NPI" : a_strInput(1) = "Practice NPI" : a_strInput(2) = "Office NPI" : a_strInput(3) = "Provider UPIN" : a_strInput(4) = "Blank"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 106
        ' List 106 has ten identifier choices in slots 0 to 9, the last being Blank.
        a_strInput(0) = "License No" : a_strInput(1) = "Provider UPIN" : a_strInput(2) = "Provider Commercial Number" : a_strInput(3) = "Provider SSN Number" : a_strInput(4) = "Provider Taxonomy" : a_strInput(5) = "Office Location Number" : a_strInput(6) = "Office CLIA Number" : a_strInput(7) = "Practice Location Number" : a_strInput(8) = "Practice CLIA Number" : a_strInput(9) = "Blank"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 107
        ' List 107 has Blank in the middle at slot 1 rather than at the end.
        a_strInput(0) = "Always Zero" : a_strInput(1) = "Blank" : a_strInput(2) = "Insurance Payments"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 108
        ' List 108 has a single entry in slot 0.
        a_strInput(0) = "Include Provider License"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 109
        ' List 109 has six claim status words. The last is the hyphenated Filed-Info Request.
        a_strInput(0) = "Pending" : a_strInput(1) = "Filed" : a_strInput(2) = "Settled" : a_strInput(3) = "Rejected" : a_strInput(4) = "Denied" : a_strInput(5) = "Filed-Info Request"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 110
        ' List 110 has two filing methods.
        a_strInput(0) = "By File" : a_strInput(1) = "By Paper"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 111
        ' List 111 has five payment sources.
        a_strInput(0) = "Direct Deposit" : a_strInput(1) = "Check" : a_strInput(2) = "Visa" : a_strInput(3) = "MasterCard" : a_strInput(4) = "Attorney"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 112
        ' List 112 has three allocation states, from none through partial to full.
        a_strInput(0) = "Unallocated" : a_strInput(1) = "Partial" : a_strInput(2) = "Allocated"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 113
        ' List 113 has four two-letter codes, stored exactly as written.
        a_strInput(0) = "CO" : a_strInput(1) = "PR" : a_strInput(2) = "PI" : a_strInput(3) = "OA"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 114
        ' List 114 has four routing choices. The last two each give a fallback after a slash.
        a_strInput(0) = "Writeoff" : a_strInput(1) = "Patient" : a_strInput(2) = "Next Insurance(if available)/Othewise Patient" : a_strInput(3) = "Next Insurance(if available)/Othewise Writeoff"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 115
        ' List 115 has five output choices. The last one asks every time.
        a_strInput(0) = "Print Data With Embedded Form" : a_strInput(1) = "Print Data on to CMS 1500 / HCFA Form" : a_strInput(2) = "Save Data to Disk (as text file)" : a_strInput(3) = "Save Data to Disk (as PDF file)" : a_strInput(4) = "Ask On Prompt Every Time"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 116
        ' List 116 has the same first three entries as list 115, then a save-form entry and a PDF
        ' entry. It has no ask-every-time entry.
        a_strInput(0) = "Print Data With Embedded Form" : a_strInput(1) = "Print Data on to CMS 1500 / HCFA Form" : a_strInput(2) = "Save Data to Disk (as text file)" : a_strInput(3) = "Save Embedded Form to Disk" : a_strInput(4) = "Save Data to Disk (as PDF file)"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 117
        ' List 117 has ten report filters, several of them in plain and (+) pairs.
        a_strInput(0) = "Charges Only" : a_strInput(1) = "Payments Only" : a_strInput(2) = "Patient Payments Only" : a_strInput(3) = "Ins Pmts After Trans" : a_strInput(4) = "Include Details" : a_strInput(5) = "Include Details(+)" : a_strInput(6) = "Include Ins Only" : a_strInput(7) = "Include Ins Only(+)" : a_strInput(8) = "Include Extended" : a_strInput(9) = "Include Extended+Details"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 118
        ' List 118 has seven payment methods, with Cash first.
        a_strInput(0) = "Cash" : a_strInput(1) = "Check" : a_strInput(2) = "Visa" : a_strInput(3) = "Mastercard" : a_strInput(4) = "American Express" : a_strInput(5) = "Discover" : a_strInput(6) = "Debit"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 119
        ' List 119 has nine identifier kinds, with Mutually Defined last.
        a_strInput(0) = "Duns(Dun & BradStreet)" : a_strInput(1) = "Duns Plus Suffix" : a_strInput(2) = "Health Industry Number (HIN)" : a_strInput(3) = "Carrier Number" : a_strInput(4) = "Fiscal Intermediary Number" : a_strInput(5) = "Medicare Provider and Supplier Number" : a_strInput(6) = "U.S Federal Tax Number" : a_strInput(7) = "National Assoc Of Insurance Company (NAIC)" : a_strInput(8) = "Mutually Defined"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 120
        ' List 120 has three statement choices.
        a_strInput(0) = "Print Original Statement" : a_strInput(1) = "Insurance Statement" : a_strInput(2) = "Detailed Insurance Statement"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 121
        ' List 121 has two date choices.
        a_strInput(0) = "Onset Date" : a_strInput(1) = "First Consulted"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 122
        ' List 122 has three single-letter entries.
        a_strInput(0) = "P" : a_strInput(1) = "S" : a_strInput(2) = "T"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 123
        ' List 123 has two provider roles.
        a_strInput(0) = "Billing" : a_strInput(1) = "Performing"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 124
        ' List 124 has seven entries, each made of a one-letter code, a hyphen and a description.
        a_strInput(0) = "A-Acute Condition" : a_strInput(1) = "C-Chronic Condition" : a_strInput(2) = "D-Non-acute" : a_strInput(3) = "E-Non-Life Threatening" : a_strInput(4) = "F-Routine" : a_strInput(5) = "G-Symptomatic" : a_strInput(6) = "M-Acute Manifestation of a Chronic Condition"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 125
        ' List 125 has four verification states, from Unverified through Failed.
        a_strInput(0) = "Unverified" : a_strInput(1) = "Under Verification" : a_strInput(2) = "Verified" : a_strInput(3) = "Failed"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 126
        ' List 126 has four lookback periods, starting with First Visit.
        a_strInput(0) = "First Visit" : a_strInput(1) = "Last Month" : a_strInput(2) = "Last 6 Month" : a_strInput(3) = "Last Year"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 127
        ' List 127 holds -3 to +3 as text, with slot i holding i - 3. The positive values carry an
        ' explicit plus sign, and 0 in slot 3 is unsigned.
        a_strInput(0) = "-3" : a_strInput(1) = "-2" : a_strInput(2) = "-1" : a_strInput(3) = "0" : a_strInput(4) = "+1" : a_strInput(5) = "+2" : a_strInput(6) = "+3"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 128
        ' List 128 has two range choices.
        a_strInput(0) = "Starting 5 Days Before" : a_strInput(1) = "Entire Month"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 129
        ' List 129 has a single entry.
        a_strInput(0) = "Biokinemetrics"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 130
        ' List 130 has two claim entries, each prefixed by a digit and a hyphen.
        a_strInput(0) = "7-Replacement Claim" : a_strInput(1) = "8-Voided Claim"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        ' The entry for list 131 is written before its number is set. The order does not change
        ' the result, because l_intCtr is only read by the load call and the buffer was cleared
        ' just above, so list 131 gets exactly one entry in slot 0.
        a_strInput(0) = "XXX"
        l_intCtr = 131
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 132
        ' List 132 has four questionnaire names, written without spaces.
        a_strInput(0) = "Oswestry" : a_strInput(1) = "NeckDisability" : a_strInput(2) = "RolandMorris" : a_strInput(3) = "PainDisability"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 133
        ' List 133 has eight display fields.
        a_strInput(0) = "Patient Name" : a_strInput(1) = "First Initial Last Name" : a_strInput(2) = "First Name Last Initial" : a_strInput(3) = "Phone Number" : a_strInput(4) = "Visit Type" : a_strInput(5) = "Service Type" : a_strInput(6) = "Provider Name" : a_strInput(7) = "Appointment Note"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 134
        ' List 134 has eleven patient report choices in slots 0 to 10.
        a_strInput(0) = "Patients By Insurance Carrier" : a_strInput(1) = "Patients By Case Type" : a_strInput(2) = "Patients By Fee Profile" : a_strInput(3) = "Patients By Diagnosis" : a_strInput(4) = "Patients By Date Of Birth" : a_strInput(5) = "Patients By Visit Type" : a_strInput(6) = "Patients By Last Completed Date" : a_strInput(7) = "Patients With An EMail Address" : a_strInput(8) = "Patients With A Cell Number" : a_strInput(9) = "Patients With EMail Or Cell" : a_strInput(10) = "Patients Without EMail Or Cell"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 135
        ' List 135 has four check choices.
        a_strInput(0) = "Patient visits without a diagnosis" : a_strInput(1) = "Patient visits with no Fee History entry" : a_strInput(2) = "Patients with duplicate transactions" : a_strInput(3) = "Patient insurance Pay Type/Copay check"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 136
        ' List 136 has five statement formats: a standard one, then two alternates, each with and
        ' without payments.
        a_strInput(0) = "Chirowrite Standard" : a_strInput(1) = "Alternate 1 without payments" : a_strInput(2) = "Alternate 1 with payments" : a_strInput(3) = "Alternate 2 without payments" : a_strInput(4) = "Alternate 2 with payments"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 137
        ' List 137 has a single entry.
        a_strInput(0) = "Export Schedule (ReviewWave Version)"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 138
        ' List 138 has four answer types, including a slash pair.
        a_strInput(0) = "Yes/No" : a_strInput(1) = "Date" : a_strInput(2) = "Open Text" : a_strInput(3) = "List"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 139
        ' List 139 holds 1 to 5, 10, 15, 20, 30 and 45 as text, followed by Custom in slot 10, so
        ' not every entry is a number.
        a_strInput(0) = "1" : a_strInput(1) = "2" : a_strInput(2) = "3" : a_strInput(3) = "4" : a_strInput(4) = "5" : a_strInput(5) = "10" : a_strInput(6) = "15" : a_strInput(7) = "20" : a_strInput(8) = "30" : a_strInput(9) = "45" : a_strInput(10) = "Custom"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 140
        ' List 140 has five time units, from Minutes to Months.
        a_strInput(0) = "Minutes" : a_strInput(1) = "Hours" : a_strInput(2) = "Days" : a_strInput(3) = "Weeks" : a_strInput(4) = "Months"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 141
        ' List 141 has five contact channels.
        a_strInput(0) = "Phone 1" : a_strInput(1) = "Phone 2" : a_strInput(2) = "Cell Phone" : a_strInput(3) = "EMail" : a_strInput(4) = "Text"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 142
        ' List 142 has three side choices, with Both first.
        a_strInput(0) = "Both" : a_strInput(1) = "Left" : a_strInput(2) = "Right"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 143
        ' List 143 holds the weekdays from Monday in slot 0 to Sunday in slot 6.
        a_strInput(0) = "Monday" : a_strInput(1) = "Tuesday" : a_strInput(2) = "Wednesday" : a_strInput(3) = "Thursday" : a_strInput(4) = "Friday" : a_strInput(5) = "Saturday" : a_strInput(6) = "Sunday"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
        a_strInput.Clear(a_strInput, 0, a_strInput.Length)

        l_intCtr = 144
        ' List 144 is the last list and has three timing choices. Unlike every earlier block, it
        ' is not followed by a Clear; the buffer is local and nothing reads it after this final
        ' load.
        a_strInput(0) = "Beginning Of The Month" : a_strInput(1) = "5 Days Before Birthday" : a_strInput(2) = "On Birthday"
        LoadComboBoxStaticArray(l_intCtr, a_strInput, DataType.DT_String)
    End Function

End Class
