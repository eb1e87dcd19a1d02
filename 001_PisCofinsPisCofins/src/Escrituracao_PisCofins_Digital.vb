''' <summary>
''' Holds the records of a block-structured bookkeeping file as typed objects from Registros, one
''' property per record code, and has no logic of its own. Records are grouped by name prefix into
''' blocks 0, A, C, D, F, M, 1 and 9. Each block opens with its 001 record and closes with its 990
''' record, and the set ends with 9999. Records that may repeat sit in List(Of T) properties, most
''' created empty with each new instance, while single records are plain references that start as
''' Nothing. Whatever code fills or writes this object decides record order, counts and parent-child
''' links.
''' </summary>
<Global.Microsoft.VisualBasic.ComClass()> Public Class Escrituracao_PisCofins_Digital


    ''' <summary>
    ''' The R prefix on the 0, 1 and 9 block properties is there only because a Visual Basic
    ''' identifier cannot begin with a digit, so R0000 stands for record 0000. Like every
    ''' single-record property here, it is Nothing until a caller assigns it.
    ''' </summary>
    Public Property R0000() As Registros.Reg0000

    Public Property R0001() As Registros.Reg0001

    Public Property R0100() As Registros.Reg0100

    Public Property R0110() As Registros.Reg0110

    Public Property R0111() As Registros.Reg0111

    ''' <summary>
    ''' The initializer runs once per constructed object, so each instance owns its own empty list
    ''' and Add works at once. The setter is public, so a caller can still replace the list or set
    ''' it to Nothing.
    ''' </summary>
    Public Property R0140() As System.Collections.Generic.List(Of Registros.Reg0140) =
            New List(Of Registros.Reg0140)

    Public Property R0150() As System.Collections.Generic.List(Of Registros.Reg0150) =
            New List(Of Registros.Reg0150)

    ''' <summary>
    ''' Single-record properties hold one object. A second assignment replaces the first, and
    ''' nothing accumulates.
    ''' </summary>
    Public Property R0190() As Registros.Reg0190

    Public Property R0200() As System.Collections.Generic.List(Of Registros.Reg0200) =
            New List(Of Registros.Reg0200)

    Public Property R0205() As Registros.Reg0205

    Public Property R0206() As Registros.Reg0206

    Public Property R0208() As Registros.Reg0208

    Public Property R0400() As System.Collections.Generic.List(Of Registros.Reg0400) =
            New List(Of Registros.Reg0400)

    Public Property R0450() As Registros.Reg0450

    Public Property R0500() As System.Collections.Generic.List(Of Registros.Reg0500) =
            New List(Of Registros.Reg0500)

    Public Property R0600() As Registros.Reg0600

    Public Property R0900() As Registros.Reg0900

    ''' <summary>
    ''' Closing record of block 0. Nothing in this class counts the block's lines, so any totals it
    ''' carries must be filled in by the caller.
    ''' </summary>
    Public Property R0990() As Registros.Reg0990

    Public Property A001() As Registros.RegA001

    Public Property A010() As Registros.RegA010

    ''' <summary>
    ''' A100 can hold many entries, but A110, A111, A120 and A170 below hold one each. With several
    ''' A100 records stored, only one child of each of those codes can be kept per object.
    ''' </summary>
    Public Property A100() As System.Collections.Generic.List(Of Registros.RegA100) =
            New List(Of Registros.RegA100)

    Public Property A110() As Registros.RegA110

    Public Property A111() As Registros.RegA111

    Public Property A120() As Registros.RegA120

    Public Property A170() As Registros.RegA170

    Public Property A990() As Registros.RegA990

    Public Property C001() As Registros.RegC001

    ''' <summary>
    ''' C010 is a list, but C100 and the other C lists are flat siblings rather than nested under a
    ''' particular C010. Which C100 belongs to which C010 can only be inferred from the order the
    ''' caller adds them.
    ''' </summary>
    Public Property C010() As System.Collections.Generic.List(Of Registros.RegC010) =
            New List(Of Registros.RegC010)

    Public Property C100() As System.Collections.Generic.List(Of Registros.RegC100) =
            New List(Of Registros.RegC100)

    Public Property C110() As Registros.RegC110

    Public Property C111() As Registros.RegC111

    Public Property C120() As Registros.RegC120

    ''' <summary>
    ''' A single C170 reference cannot hold one item per C100 in the list above. Every C100 shares
    ''' this one slot.
    ''' </summary>
    Public Property C170() As Registros.RegC170

    Public Property C175() As Registros.RegC175

    Public Property C180() As System.Collections.Generic.List(Of Registros.RegC180) =
            New List(Of Registros.RegC180)

    Public Property C181() As Registros.RegC181

    Public Property C185() As Registros.RegC185

    Public Property C188() As Registros.RegC188

    Public Property C190() As System.Collections.Generic.List(Of Registros.RegC190) =
            New List(Of Registros.RegC190)

    Public Property C191() As Registros.RegC191

    Public Property C195() As Registros.RegC195

    Public Property C198() As Registros.RegC198

    Public Property C199() As Registros.RegC199

    Public Property C380() As Registros.RegC380

    Public Property C381() As Registros.RegC381

    Public Property C385() As Registros.RegC385

    Public Property C395() As Registros.RegC395

    Public Property C396() As Registros.RegC396

    ''' <summary>
    ''' C400 and C405 are separate flat lists, so the link between a C405 and its C400 exists only
    ''' through insertion order kept by the caller.
    ''' </summary>
    Public Property C400() As System.Collections.Generic.List(Of Registros.RegC400) =
            New List(Of Registros.RegC400)

    Public Property C405() As System.Collections.Generic.List(Of Registros.RegC405) =
            New List(Of Registros.RegC405)

    Public Property C481() As Registros.RegC481

    Public Property C485() As Registros.RegC485

    Public Property C489() As Registros.RegC489

    Public Property C490() As Registros.RegC490

    Public Property C491() As System.Collections.Generic.List(Of Registros.RegC491) =
            New List(Of Registros.RegC491)

    Public Property C495() As System.Collections.Generic.List(Of Registros.RegC495) =
            New List(Of Registros.RegC495)

    Public Property C499() As Registros.RegC499

    Public Property C500() As System.Collections.Generic.List(Of Registros.RegC500) =
            New List(Of Registros.RegC500)

    Public Property C501() As Registros.RegC501

    Public Property C505() As Registros.RegC505

    Public Property C509() As Registros.RegC509

    Public Property C600() As Registros.RegC600

    Public Property C601() As Registros.RegC601

    Public Property C605() As Registros.RegC605

    Public Property C609() As Registros.RegC609

    Public Property C860() As System.Collections.Generic.List(Of Registros.RegC860) =
            New List(Of Registros.RegC860)

    Public Property C870() As System.Collections.Generic.List(Of Registros.RegC870) =
            New List(Of Registros.RegC870)

    ''' <summary>
    ''' Closing record of block C. Its value is assigned from outside, like every other property.
    ''' </summary>
    Public Property C990() As Registros.RegC990

    Public Property D001() As Registros.RegD001

    Public Property D010() As System.Collections.Generic.List(Of Registros.RegD010) =
            New List(Of Registros.RegD010)

    ''' <summary>
    ''' D100 and D500 are the only lists in block D. The other D records, including D101 and D105,
    ''' hold one object each.
    ''' </summary>
    Public Property D100() As System.Collections.Generic.List(Of Registros.RegD100) =
            New List(Of Registros.RegD100)

    Public Property D101() As Registros.RegD101

    Public Property D105() As Registros.RegD105

    Public Property D111() As Registros.RegD111

    Public Property D200() As Registros.RegD200

    Public Property D201() As Registros.RegD201

    Public Property D205() As Registros.RegD205

    Public Property D209() As Registros.RegD209

    Public Property D300() As Registros.RegD300

    Public Property D309() As Registros.RegD309

    Public Property D350() As Registros.RegD350

    Public Property D359() As Registros.RegD359

    Public Property D500() As System.Collections.Generic.List(Of Registros.RegD500) =
            New List(Of Registros.RegD500)

    Public Property D501() As Registros.RegD501

    Public Property D505() As Registros.RegD505

    Public Property D509() As Registros.RegD509

    Public Property D600() As Registros.RegD600

    Public Property D601() As Registros.RegD601

    Public Property D605() As Registros.RegD605

    Public Property D609() As Registros.RegD609

    Public Property D990() As Registros.RegD990

    Public Property F001() As Registros.RegF001

    ''' <summary>
    ''' F010, F100 and F120 are lists, while F111 and F129 hold one object each.
    ''' </summary>
    Public Property F010() As System.Collections.Generic.List(Of Registros.RegF010) =
            New List(Of Registros.RegF010)

    Public Property F100() As System.Collections.Generic.List(Of Registros.RegF100) =
            New List(Of Registros.RegF100)

    Public Property F111() As Registros.RegF111

    Public Property F120() As System.Collections.Generic.List(Of Registros.RegF120) =
            New List(Of Registros.RegF120)

    Public Property F129() As Registros.RegF129

    Public Property F130() As Registros.RegF130

    Public Property F139() As Registros.RegF139

    Public Property F150() As Registros.RegF150

    Public Property F200() As Registros.RegF200

    Public Property F205() As Registros.RegF205

    Public Property F210() As Registros.RegF210

    Public Property F211() As Registros.RegF211

    Public Property F600() As Registros.RegF600

    Public Property F700() As Registros.RegF700

    Public Property F800() As Registros.RegF800

    Public Property F990() As Registros.RegF990

    Public Property M001() As Registros.RegM001

    ''' <summary>
    ''' M100 is a list, but M105 below is a single reference. Several M100 entries therefore share
    ''' one M105 slot.
    ''' </summary>
    Public Property M100() As System.Collections.Generic.List(Of Registros.RegM100) =
            New List(Of Registros.RegM100)

    Public Property M105() As Registros.RegM105

    Public Property M110() As System.Collections.Generic.List(Of Registros.RegM110) =
            New List(Of Registros.RegM110)

    Public Property M200() As System.Collections.Generic.List(Of Registros.RegM200) =
            New List(Of Registros.RegM200)

    Public Property M205() As Registros.RegM205

    Public Property M210() As Registros.RegM210

    Public Property M211() As Registros.RegM211

    Public Property M220() As Registros.RegM220

    Public Property M230() As Registros.RegM230

    Public Property M300() As Registros.RegM300

    Public Property M350() As Registros.RegM350

    Public Property M400() As System.Collections.Generic.List(Of Registros.RegM400) =
            New List(Of Registros.RegM400)

    ''' <summary>
    ''' This list has no initializer, unlike the M lists around it, so it starts as Nothing. Calling
    ''' Add on a new object throws NullReferenceException until a list is assigned.
    ''' </summary>
    Public Property M410() As System.Collections.Generic.List(Of Registros.RegM410)

    Public Property M500() As System.Collections.Generic.List(Of Registros.RegM500) =
            New List(Of Registros.RegM500)

    Public Property M505() As Registros.RegM505

    Public Property M510() As System.Collections.Generic.List(Of Registros.RegM510) =
           New List(Of Registros.RegM510)

    Public Property M600() As System.Collections.Generic.List(Of Registros.RegM600) =
            New List(Of Registros.RegM600)

    Public Property M605() As Registros.RegM605

    Public Property M610() As Registros.RegM610

    Public Property M611() As Registros.RegM611

    Public Property M620() As Registros.RegM620

    Public Property M630() As Registros.RegM630

    Public Property M700() As Registros.RegM700

    Public Property M800() As System.Collections.Generic.List(Of Registros.RegM800) =
            New List(Of Registros.RegM800)

    ''' <summary>
    ''' Starts as Nothing for the same reason as M410. Assign a list before adding M810 records.
    ''' </summary>
    Public Property M810() As System.Collections.Generic.List(Of Registros.RegM810)

    Public Property M990() As Registros.RegM990

    Public Property R1001() As Registros.Reg1001

    ''' <summary>
    ''' Has no initializer, so it is Nothing on a new object, while R1100 and R1500 below start as
    ''' empty lists.
    ''' </summary>
    Public Property R1010() As System.Collections.Generic.List(Of Registros.Reg1010)

    Public Property R1020() As Registros.Reg1020

    Public Property R1100() As System.Collections.Generic.List(Of Registros.Reg1100) =
            New List(Of Registros.Reg1100)

    Public Property R1101() As Registros.Reg1101

    Public Property R1102() As Registros.Reg1102

    Public Property R1200() As Registros.Reg1200

    Public Property R1210() As Registros.Reg1210

    Public Property R1220() As Registros.Reg1220

    Public Property R1300() As Registros.Reg1300

    ''' <summary>
    ''' R1500 is a list, while R1501 and R1502 after it hold one object each.
    ''' </summary>
    Public Property R1500() As System.Collections.Generic.List(Of Registros.Reg1500) =
            New List(Of Registros.Reg1500)

    Public Property R1501() As Registros.Reg1501

    Public Property R1502() As Registros.Reg1502

    Public Property R1600() As Registros.Reg1600

    Public Property R1610() As Registros.Reg1610

    Public Property R1620() As Registros.Reg1620

    Public Property R1700() As Registros.Reg1700

    Public Property R1800() As Registros.Reg1800

    Public Property R1809() As Registros.Reg1809

    Public Property R1990() As Registros.Reg1990

    Public Property R9001() As Registros.Reg9001

    ''' <summary>
    ''' Starts as Nothing, so code that builds the 9900 entries must create the list first. If
    ''' anything reads it before that, it must allow for Nothing.
    ''' </summary>
    Public Property R9900() As System.Collections.Generic.List(Of Registros.Reg9900)

    Public Property R9990() As Registros.Reg9990

    ''' <summary>
    ''' Last record of the set, held as a single reference. The class never derives it from the
    ''' other properties, so it is Nothing until assigned.
    ''' </summary>
    Public Property R9999() As Registros.Reg9999

End Class
