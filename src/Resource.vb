''' <summary>
''' Disassembles the PRG-ROM of an iNES image as NES 6502 code. The constructor copies the ROM into
''' a 64 KB CPU address image and sets up a parallel map holding one flag byte per address. Pass1
''' traces execution from the NMI, reset and IRQ vectors through ProcessCode, which recurses into
''' branch, JSR and JMP targets, marks instruction and operand bytes as code, rolls undecodable runs
''' back to data and records jump targets in LabelLookup. Disassemble, CodeCount, DataCount,
''' GetAllLabels and CycleCount only read the map, so Pass1 must run before them; until then every
''' ROM byte except the vectors is flagged as data. Disassemble emits x816 or DASM source, printing
''' code, pointer words and data byte runs according to those flags.
''' </summary>
Public Class Resource


    ''' <summary>
    ''' Bit flags combined in each m_map entry; a byte may carry several, e.g. an instruction start
    ''' holds CODE+INSTR (17) and a labelled one CODE+INSTR+LABEL (21).
    ''' </summary>
    Private Enum DATATYPE As Byte
        CODE = 1
        DATA = 2
        LABEL = 4
        PTR = 8
        INSTR = 16
    End Enum

    ''' <summary>
    ''' Assembler syntax for Disassemble: X816 writes .BASE, .DB and .DW, while DASM writes .ORG,
    ''' DC.B and DC.W.
    ''' </summary>
    Public Enum OUTPUTYPE As Byte
        X816 = 1
        DASM = 2
    End Enum


    ''' <summary>
    ''' Text returned by GetOpLog; ProcessCode appends a separator line at the end of each call, but
    ''' only while m_bEnableLog is set.
    ''' </summary>
    Private m_Log As New System.Text.StringBuilder


    ''' <summary>
    ''' Receives each branch, JSR and JMP target together with the address of the instruction that
    ''' jumps there.
    ''' </summary>
    Private m_LabelLookup As DataObjects.LabelLookup
    Public ReadOnly Property LabelLookup() As DataObjects.LabelLookup
        Get
            Return m_LabelLookup
        End Get
    End Property

    Private m_iROMBANKS As Integer
    ''' <summary>
    ''' Supplies the OutputType that Disassemble uses to pick the output syntax.
    ''' </summary>
    Private m_oSettings As DataObjects.Settings
    Public Property Settings() As DataObjects.Settings
        Get
            Return m_oSettings
        End Get
        Set(ByVal value As DataObjects.Settings)
            Me.m_oSettings = value
        End Set
    End Property

    ''' <summary>
    ''' Raw iNES file bytes; the PRG data is read starting after the 16-byte header.
    ''' </summary>
    Private m_ROM() As Byte
    Private m_bEnableLog As Boolean = False
    ''' <summary>
    ''' 64 KB CPU address image; only the PRG-ROM window is filled and everything below it stays
    ''' zero, so operands or traces pointing into RAM read zero bytes.
    ''' </summary>
    Private m_NESMEMORY(65535) As Byte

    ''' <summary>
    ''' One DATATYPE flag byte per CPU address, indexed the same way as m_NESMEMORY.
    ''' </summary>
    Private m_map(65535) As Byte


    ''' <summary>
    ''' Disassemble takes its format from Settings.OutputType, not from this field.
    ''' </summary>
    Private m_iOutputtype As OUTPUTYPE = OUTPUTYPE.X816
    Public Property OutputType() As OUTPUTYPE
        Get
            Return m_iOutputtype
        End Get
        Set(ByVal value As OUTPUTYPE)
            Me.m_iOutputtype = value
        End Set
    End Property
    ''' <summary>
    ''' When set, Disassemble puts a 68K-style rendering in front of the instructions it knows how
    ''' to translate.
    ''' </summary>
    Private m_i68Kmode As Boolean = False

    ''' <summary>
    ''' Addressing-mode codes stored in opaddrmodeLookup. As instance fields they must stay declared
    ''' above that table, because field initializers run in declaration order and the table would
    ''' otherwise be filled with zeros.
    ''' </summary>
    Dim UNDF As Integer = 0
    Dim IMPL As Integer = 1
    Dim IMMD As Integer = 2
    Dim ZERO As Integer = 3
    Dim ZERX As Integer = 4
    Dim ZERY As Integer = 5
    Dim ABSL As Integer = 6
    Dim ABSX As Integer = 7
    Dim ABSY As Integer = 8
    Dim INDR As Integer = 9
    Dim INDX As Integer = 10
    Dim INDY As Integer = 11
    Dim RELV As Integer = 12



    ''' <summary>
    ''' AND masks that each clear one DATATYPE bit, e.g. NOT_DATA (&amp;HFD) turns 19
    ''' (CODE+DATA+INSTR) into 17.
    ''' </summary>
    Dim NOT_CODE As Byte = &HFE
    Dim NOT_DATA As Byte = &HFD
    Dim NOT_LABEL As Byte = &HFB
    Dim NOT_PTR As Byte = &HF7
    Dim NOT_INSTR As Byte = &HEF


    Private m_oINES As DataObjects.iNES
    ''' <summary>
    ''' oINES.PRGROM picks the window: 1 maps 16 KB at $C000, 2 maps 32 KB at $8000, and any other
    ''' count copies nothing, leaving the image all zero.
    ''' </summary>
    Public Sub New(ByVal oINES As DataObjects.iNES, ByVal oSettings As DataObjects.Settings)

        m_LabelLookup = New DataObjects.LabelLookup
        m_oSettings = oSettings
        If oINES Is Nothing Then

        Else
            m_ROM = oINES.Data
        End If
        m_oINES = oINES

        'memory mapping of PRG-ROM
        If oINES.PRGROM = 1 Then 'padd 16kb
            ' ROM byte $10, the first byte after the header, lands at $C000 and the single bank
            ' ends at $FFFF.
            For i = 0 To 16383
                m_NESMEMORY(49152 + i) = m_ROM(&H10 + i)
            Next
        ElseIf oINES.PRGROM = 2 Then 'padd 32kb
            ' ROM byte $10 lands at $8000, so the two banks fill $8000-$FFFF.
            For i = 0 To 32767
                m_NESMEMORY(32768 + i) = m_ROM(&H10 + i)
            Next
        End If

        ' Every address starts as data only; ProcessCode claims code from here on.
        For i = 0 To 65535
            m_map(i) = DATATYPE.DATA
        Next

        ' The NMI, reset and IRQ vector words at $FFFA-$FFFF are flagged CODE+PTR (9) without
        ' DATA, so ProcessCode never decodes them as instructions and Disassemble prints them as
        ' three pointer words.
        m_map(&HFFFA) = DATATYPE.CODE + DATATYPE.PTR
        m_map(&HFFFB) = DATATYPE.CODE + DATATYPE.PTR
        m_map(&HFFFC) = DATATYPE.CODE + DATATYPE.PTR
        m_map(&HFFFD) = DATATYPE.CODE + DATATYPE.PTR
        m_map(&HFFFE) = DATATYPE.CODE + DATATYPE.PTR
        m_map(&HFFFF) = DATATYPE.CODE + DATATYPE.PTR

    End Sub

    ''' <summary>
    ''' The array is returned by reference, so callers see the live flags and any change they make
    ''' reaches Disassemble.
    ''' </summary>
    Public ReadOnly Property Map() As Byte()
        Get
            Return m_map
        End Get
    End Property

    ''' <summary>
    ''' Counts the addresses from the PRG base ($C000, or $8000 for two banks) up to $FFFF whose
    ''' CODE bit is set; this includes operand bytes, the vector words and pointer-table words.
    ''' </summary>
    Public ReadOnly Property CodeCount() As Integer
        Get
            Dim start As Integer = 49152

            If (m_oINES.PRGROM = 2) Then start = 32768

            Dim iCount As Integer = 0

            For i = start To 65535
                If isCode(i) Then iCount += 1
            Next
            Return iCount
        End Get
    End Property

    ''' <summary>
    ''' Same range as CodeCount but counts the DATA bit. The first byte of each pointer-table word
    ''' keeps its DATA bit when CODE and PTR are added, so it is counted here and in CodeCount.
    ''' </summary>
    Public ReadOnly Property DataCount() As Integer
        Get
            Dim iCount As Integer = 0
            Dim start As Integer = 49152

            If (m_oINES.PRGROM = 2) Then start = 32768

            For i = start To 65535
                If isData(i) Then iCount += 1
            Next
            Return iCount
        End Get
    End Property

    ''' <summary>
    ''' Traces from the three vectors in the order reset ($FFFC), IRQ/BRK ($FFFE), NMI ($FFFA).
    ''' Because ProcessCode stops at bytes that are already claimed, code shared by several handlers
    ''' is decoded once. Always returns True.
    ''' </summary>
    Public Function Pass1() As Boolean

        ProcessCode(Read16Bit(&HFFFC))

        ProcessCode(Read16Bit(&HFFFE))

        ProcessCode(Read16Bit(&HFFFA))

        If m_bEnableLog = True Then
            'dump map to file
            Dim F As New System.IO.FileStream("q:\map.bin", IO.FileMode.Create)
            F.Write(m_map, 0, m_map.Length)
            F.Close()
            F = Nothing
        End If

        Return True
    End Function


    Public ReadOnly Property GetOpLog() As String
        Get
            Return m_Log.ToString
        End Get
    End Property

    ''' <summary>
    ''' Sums the opcycleLookup entries of the straight-line run starting at Offset. It does not
    ''' follow branches or calls and adds no extra cycles. It stops after RTS, RTI or either JMP,
    ''' and that instruction is still counted; it also stops at the first byte without the CODE flag
    ''' or at $FFFF. Example: LDA #$00 (2) followed by RTS (6) returns 8.
    ''' </summary>
    Public Function CycleCount(ByVal Offset As Integer) As Integer

        Dim bInRoutine As Boolean = True
        Dim iCycleCount As Integer = 0
        Dim OpCount As Integer = 0

        While (isCode(Offset) And bInRoutine = True And Offset < 65535)

            Dim iOpsize As Integer

            Dim opcode As Byte = m_NESMEMORY(Offset)

            iOpsize = oplengthLookup(opcode)

            iCycleCount += opcycleLookup(opcode)
            OpCount += 1

            Select Case opcode
                Case &H60, &H40, &H4C, &H6C
                    bInRoutine = False
            End Select

            Offset += iOpsize
        End While

        Return iCycleCount

    End Function


    ''' <summary>
    ''' Decodes linearly from Offset, claiming each instruction as code and recursing into every
    ''' branch, JSR, JMP and in-ROM JMP indirect target before continuing, so reachable code is
    ''' marked depth first. It returns True when it advanced past Offset. It returns False when the
    ''' start was already traced, or when the first opcode there has length 0.
    ''' </summary>
    Public Function ProcessCode(ByVal Offset As Integer) As Boolean

        'if already processed as code, return false
        If (isCode(Offset) And Not isInstr(Offset)) Then
            Return False
        End If
        'Process the given subroutine, follow all branches so the start of each subroutine/branch gets a label
        Dim iOpsize As Integer
        Dim bRTS As Boolean = False
        Dim opcode As Byte


        ' Rollback point: if decoding fails, the bytes from here up to the failing instruction
        ' revert to data. It moves past each branch and JSR, so the code before them stays
        ' claimed.
        Dim iSubroutineStart As Integer = Offset
        Dim iBranchOffset As Integer
        ' Set by a JSR and cleared by a branch; it tells the failure path to read the bytes after
        ' the JSR as pointer words.
        Dim bPtrTable As Boolean = False
        Dim labelOffset As Integer

        'new subroutine, set subroutine start offset
        Dim iStartOffset As Integer = Offset

        ' The trace stops at the first byte that is no longer plain data, so running into code
        ' traced earlier ends it without decoding that code again.
        While bRTS = False And isData(Offset)

            opcode = m_NESMEMORY(Offset) 'read opcode
            iOpsize = oplengthLookup(opcode)

            ' Undefined opcodes have length 0 in oplengthLookup and are left unmarked here; the
            ' Case Else path deals with them.
            If iOpsize > 0 Then
                ' The DATA bit is cleared before INSTR and CODE are added, so an
                ' instruction start holds INSTR+CODE and no DATA.
                m_map(Offset) = m_map(Offset) And NOT_DATA
                m_map(Offset) = m_map(Offset) + DATATYPE.INSTR + DATATYPE.CODE 'op found.

                'mark operand data
                For i = 1 To iOpsize - 1
                    m_map(Offset + i) = m_map(Offset + i) And NOT_DATA
                    'mark byte as not instruction start for disassembly
                    m_map(Offset + i) = m_map(Offset + i) And NOT_INSTR

                    'only op/code will get labels. make sure add calls subsequently don't mark a label
                    m_map(Offset + i) = m_map(Offset + i) And NOT_LABEL
                    m_map(Offset + i) += DATATYPE.CODE 'op found.
                Next
            End If

            ' Opcodes listed without a body need no follow-up, and decoding simply continues with
            ' the next instruction.
            Select Case opcode
                Case &H0 'BRK  imp 
                Case &H1 'ORA  (ind,X)
                Case &H5 'ORA  zp
                Case &H6 'ASL  zp
                Case &H8 'PHP  imp 
                Case &H9 'ORA  #
                Case &HA 'ASL  A
                Case &H11 'ORA  (ind),Y
                Case &H15 'ORA  zp,X
                Case &H16 'ASL  zp,X
                Case &H18 'CLC  imp 
                Case &H21 'AND' (ind,X)
                Case &H24 'BIT  zp
                Case &H25 'AND  zp
                Case &H26 'ROL  zp
                Case &H28 'PLP imp
                Case &H29 'AND  #
                Case &H2A 'ROL  A
                Case &H31 'AND  (ind),Y
                Case &H35 'AND  zp,X
                Case &H36 'ROL  zp,X
                Case &H38 'SEC  imp 
                Case &H41 'EOR  (ind,X)
                Case &H45 'EOR  zp
                Case &H46 'LSR  zp
                Case &H48 'PHA  imp 
                Case &H49 'EOR  #
                Case &H4A 'LSR  A
                Case &H51 'EOR  (ind),Y
                Case &H55 'EOR  zp,X
                Case &H56 'LSR zp,x
                Case &H58 'CLI  imp
                Case &H61 'ADC  (ind,X)
                Case &H65 'ADC  zp
                Case &H66 'ROR  zp
                Case &H68 'PLA  imp
                Case &H69 'ADC  #
                Case &H6A 'ROR  a
                Case &H71 'ADC  (ind,),y
                Case &H75 'ADC zp,x
                Case &H76 'ROR  zp,x
                Case &H78 'SEI  imp
                Case &H81 'STA (IND,X)
                Case &H84 'STY  zp
                Case &H85 'STA  zp
                Case &H86 'STX  zp
                Case &H88 'DEY  imp
                Case &H8A 'TXA imp
                Case &H8C 'STY  abs
                Case &H8D 'STA  abs
                Case &H8E 'STX  abs
                Case &H91 'STA  (IND),Y
                Case &H94 'STY  zp,X
                Case &H95 'STA  zp,X
                Case &H96 'STX  zp,y
                Case &H98 'TYA  imp 
                Case &H99 'STA  abs,Y
                Case &H9A 'TXS  imp
                Case &H9D 'STA  abs,X
                Case &HA0 'LDY  #
                Case &HA1 'LDA  (ind,X)
                Case &HA2 'LDX  #
                Case &HA4 'LDY  zp
                Case &HA5 'LDA  zp
                Case &HA6 'LDX  zp
                Case &HA8 'TAY  imp 
                Case &HA9 'LDA  #
                Case &HAA 'TAX  imp 
                Case &HB1 'LDA  (ind),Y
                Case &HB4 'LDY zp,X
                Case &HB5 'LDA  zp,X
                Case &HB6 'LDX  zp,Y
                Case &HB8 'CLV  imp 
                Case &HBA 'TSX  imp 
                Case &HC0 'CPY  #
                Case &HC1 'CMP  (ind,X)
                Case &HC4 'CPY  zp
                Case &HC5 'CMP  zp
                Case &HC6 'DEC  zp
                Case &HC8 'INY  imp 
                Case &HC9 'CMP  #
                Case &HCA 'DEX  imp 
                Case &HCE 'DEC  abs
                Case &HD1 'CMP  (ind),Y
                Case &HD5 'CMP  zp,X
                Case &HD6 'DEC zp,x
                Case &HD8 'CLD  imp 
                Case &HDE 'DEC  abs,X
                Case &HE0 'CPX  #
                Case &HE1 'SBC  (ind,X)
                Case &HE4 'CPX  zp
                Case &HE5 'SBC  zp
                Case &HE6 'INC  zp
                Case &HE8 'INX  imp 
                Case &HE9 'SBC  #
                Case &HEA 'NOP  imp 
                Case &HEE 'INC  abs
                Case &HF1 'SBC  (ind),Y
                Case &HF5 'SBC  zp,X
                Case &HF6 'INC  zp,X
                Case &HF8 'SED  imp 
                Case &HFE 'INC  abs,X

                ' An absolute or absolute-indexed operand pointing into ROM may name a data table,
                ' so checkDataLabel may label its target. The absolute stores and the absolute INC
                ' and DEC opcodes listed above do not get this check.
                Case &HD, &HE, &H19, &H1D, &H1E, &H2C, &H2D, &H2E, &H39, &H3D, &H3E, &H4D, &H4E, &H59, &H5D, &H5E, &H6D, &H6E, &H79, &H7D, &H7E, &HAC, &HAD, &HAE, &HB9, &HBC, &HBD, &HBE, &HCC, &HCD, &HD9, &HDD, &HEC, &HED, &HF9, &HFD
                    'ABSA
                    checkDataLabel(Offset + 1)

                Case &H10, &H30, &H50, &H70, &H90, &HB0, &HD0, &HF0
                    'relative branch Bxx offset
                    iBranchOffset = m_NESMEMORY(Offset + 1)
                    ' An offset byte below 128 jumps forward from the next instruction: byte 5 at
                    ' $C010 gives $C017.
                    If iBranchOffset < 128 Then 'forward branch
                        labelOffset = Offset + 2 + iBranchOffset
                        m_LabelLookup.AddLabel(labelOffset, Offset)
                        ProcessCode(labelOffset)
                    Else
                        ' Not, then And &H7F, yields 255 minus the byte, so the target is Offset -
                        ' (255 - b) + 1 = Offset + 2 + b - 256. At $C010, byte $FE gives $C010 and
                        ' byte $F0 gives $C002.
                        iBranchOffset = Not iBranchOffset
                        iBranchOffset = iBranchOffset And &H7F
                        labelOffset = Offset - iBranchOffset + 1
                        m_LabelLookup.AddLabel(labelOffset, Offset)
                        ProcessCode(labelOffset)
                    End If
                    ' A conditional branch can fall through, so tracing continues; the rollback
                    ' point moves past the branch and pointer-table reading is switched off.
                    iSubroutineStart = Offset + 2
                    bPtrTable = False

                Case &H20
                    'JSR  abs 
                    m_LabelLookup.AddLabel(Read16Bit(Offset + 1), Offset)
                    ' The callee is traced first, so it stays claimed even if the bytes after this
                    ' JSR later turn out not to be code.
                    ProcessCode(Read16Bit(Offset + 1))
                    iSubroutineStart = Offset + 3
                    ' If decoding fails before the next branch, the bytes right after this JSR are
                    ' read as pointer words on the failure path.
                    bPtrTable = True
                Case &H4C
                    'JMP absolute
                    m_LabelLookup.AddLabel(Read16Bit(Offset + 1), Offset)
                    ' The target is traced and then this run ends, because nothing falls through
                    ' an unconditional jump.
                    ProcessCode(Read16Bit(Offset + 1))
                    bRTS = True
                Case &H40, &H60   'RTI,RTS
                    'function end
                    bRTS = True
                Case &H6C
                    'JMP  (IND)
                    'jmp ind is used as a jump table 
                    'is the high byte a ram or rom address, if its in rom then process code
                    If m_NESMEMORY(Offset + 2) >= &H80 Then
                        ' Only the single word stored at the operand address is followed: JMP
                        ' ($C100) traces the address held in $C100-$C101. A pointer stored in RAM
                        ' (high byte below $80) cannot be resolved from the ROM and is skipped.
                        ProcessCode(Read16Bit(Read16Bit(Offset + 1)))
                    End If
                    bRTS = True

                Case Else
                    'unknown opcode: the bytes since the last branch point are data
                    If iOpsize > 0 Then

                        ' Offset moves to the last byte of the failing instruction. An opcode with
                        ' a nonzero length that reaches this path was marked INSTR+CODE above and
                        ' has to be reverted as well; for length 0, Offset already points at the
                        ' opcode.
                        Offset += iOpsize - 1

                    End If

                    ' Walks backwards down to the rollback point. LABEL bits are kept, so labels
                    ' already set on these bytes still appear in the data output.
                    While Offset >= iSubroutineStart

                        'clear code map for this byte
                        m_map(Offset) = m_map(Offset) And NOT_CODE
                        'mark byte as not instruction start
                        m_map(Offset) = m_map(Offset) And NOT_INSTR

                        'mark as data
                        m_map(Offset) = m_map(Offset) Or DATATYPE.DATA

                        'decrease offset
                        Offset -= 1
                    End While

                    ' Offset now equals iSubroutineStart, the first byte that was reverted.
                    Offset += 1

                    'after a jsr, words that point into rom are a pointer table
                    If bPtrTable = True Then

                        ' Reads consecutive little-endian words while the byte is flagged exactly
                        ' DATA, with no label or other bit, and the high byte is $80 or more.
                        ' Example: after a JSR at $C000, the undefined opcode $12 at $C003 fails.
                        ' The bytes 12 C1 34 C2 there then trace $C112 and $C234 and flag
                        ' $C003-$C006 CODE+PTR, and the loop ends at the first word whose high
                        ' byte is below $80.
                        While m_map(Offset) = DATATYPE.DATA And m_NESMEMORY(Offset + 1) >= &H80

                            ProcessCode(Read16Bit(Offset))
                            'mark both bytes of the pointer
                            m_map(Offset) = m_map(Offset) Or DATATYPE.CODE Or DATATYPE.PTR

                            Offset += 1
                            m_map(Offset) = m_map(Offset) Or DATATYPE.CODE Or DATATYPE.PTR

                            Offset += 1
                        End While

                    End If

                    ' The failure path always ends this trace.
                    bRTS = True
            End Select

            ' Steps to the next opcode; after the failure path this only affects the test below
            ' that decides whether the trace changed.
            Offset += iOpsize
        End While

        'if offset changed or the start is code
        'then mark the first byte as a label
        If Not (Offset = iStartOffset) Or (isCode(iStartOffset)) Then
            ' The start gets a label when this call decoded something, or when it found an
            ' instruction start traced earlier. A start whose first opcode had length 0 and was
            ' reverted gets no label.
            m_map(iStartOffset) = m_map(iStartOffset) Or DATATYPE.LABEL
        End If

        If m_bEnableLog Then
            m_Log.Append("----------------" & vbCrLf)
        End If
        If Offset <> iStartOffset Then 'changed
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Walks the map from the PRG base and emits one block per run: pointer words for PTR bytes,
    ''' one line per instruction start, and byte lines for data runs. Labels are printed as L
    ''' followed by four hex digits, the same names GetAllLabels returns.
    ''' </summary>
    Public Function Disassemble() As String
        Dim iAddrMode As Integer
        Dim iValue, opcode As Integer
        Dim sb As New System.Text.StringBuilder
        Dim sbOp As New System.Text.StringBuilder

        Dim iOffset As Integer = 49152

        If (m_oINES.PRGROM = 2) Then iOffset = 32768

        If m_oSettings.OutputType() = OUTPUTYPE.X816 Then
            sb.Append(".MEM 8" & vbCrLf)
            sb.Append(".INDEX 8" & vbCrLf)

            If m_oINES.PRGROM = 1 Then
                sb.Append(".BASE $C000" & vbCrLf & vbCrLf)
            ElseIf m_oINES.PRGROM = 2 Then
                sb.Append(".BASE $8000" & vbCrLf & vbCrLf)
            End If

        ElseIf m_oSettings.OutputType = OUTPUTYPE.DASM Then
            sb.Append("    PROCESSOR 6502" & vbCrLf)
            If m_oINES.PRGROM = 1 Then
                sb.Append("    .ORG $C000,0" & vbCrLf & vbCrLf)
            ElseIf m_oINES.PRGROM = 2 Then
                sb.Append("    .ORG $8000,0" & vbCrLf & vbCrLf)
            End If
        End If

        ' $FFFF never starts a block; the last vector word begins at $FFFE and is printed by the
        ' pointer loop.
        While iOffset < &HFFFF

            If isCode(iOffset) Then
                ' Pointer bytes are tested before instructions because the vectors and pointer
                ' tables also carry the CODE bit.
                If isPtr(iOffset) Then


                    sb.Append(vbCrLf)

                    While iOffset < &HFFFF And isPtr(iOffset)
                        Select Case m_oSettings.OutputType()
                            Case OUTPUTYPE.X816
                                sb.Append(".DW ")
                            Case OUTPUTYPE.DASM
                                sb.Append(vbTab & "DC.W ")
                        End Select
                        ' Words are stored low byte first, so the text is built from the high byte
                        ' and then the low byte; bytes 00 C0 with a label at $C000 print LC000.
                        If isLabel(Read16Bit(iOffset)) Then
                            sb.Append("L" & Right("00" & Hex(m_NESMEMORY(iOffset + 1)), 2) & Right("00" & Hex(m_NESMEMORY(iOffset)), 2))
                        Else
                            sb.Append("$" & Right("00" & Hex(m_NESMEMORY(iOffset + 1)), 2) & Right("00" & Hex(m_NESMEMORY(iOffset)), 2))
                        End If

                        sb.Append(vbCrLf)
                        iOffset += 2
                    End While
                    sb.Append(vbCrLf)
                Else
                    If isLabel(iOffset) = True Then
                        sb.Append("L" & Int16ToHex(iOffset) & ":")
                        sb.Append(vbCrLf)
                    End If
                    opcode = m_NESMEMORY(iOffset)

                    sb.Append(vbTab)

                    ' For the opcodes listed, the translation is written first, and the tab and
                    ' ;** that follow turn the 6502 mnemonic printed next into a trailing comment.
                    ' Opcodes that are not listed get no prefix.
                    If m_i68Kmode = True Then
                        'translate 6502 like 68K. simple replacement of syntax
                        Dim bOutput As Integer = 1
                        Select Case opcode
                            Case &H5
                                'ORA  zp
                                sb.Append("or.b $" & Hex(m_NESMEMORY(iOffset + 1)) & "(MEM),ACC")
                            Case &H9
                                'ORA  #
                                sb.Append("or.b #" & Hex(m_NESMEMORY(iOffset + 1)) & ",ACC")
                            Case &H15
                                'ORA  zp,X
                                sb.Append("or.b #$" & Hex(m_NESMEMORY(iOffset + 1)) & ",X")
                            Case &H25
                                'AND  zp
                                sb.Append("and.b $" & Hex(m_NESMEMORY(iOffset + 1)) & ",ACC")
                            Case &H26
                                'ROL  zp
                                sb.Append("rol.b #1,$" & Hex(m_NESMEMORY(iOffset + 1)))
                            Case &H29
                                'AND  #
                                sb.Append("and.b   #$" & Hex(m_NESMEMORY(iOffset + 1)) & ",ACC")
                            Case &H2A
                                'ROL  A
                                sb.Append("rol.b   #1,ACC")
                            Case &H36
                                'ROL  zp,X
                                sb.Append("rol.b #1,$" & Hex(m_NESMEMORY(iOffset + 1)) & ",X")
                            Case &H49
                                'EOR  #
                                sb.Append("eor.b $" & Hex(m_NESMEMORY(iOffset + 1)) & "(MEM),ACC")
                            Case &H48
                                'PHA  imp
                                sb.Append("move.b  ACC,-(a6)")
                            Case &H4A
                                'LSR  A
                                sb.Append("lsr.b #1,ACC")
                            Case &H66
                                'ROR  zp
                                sb.Append("ror.b #1,$" & Hex(m_NESMEMORY(iOffset + 1)))
                            Case &H76
                                'ROR  zp,X
                                sb.Append("ror.b #1,$" & Hex(m_NESMEMORY(iOffset + 1)) & ",X")
                            Case &H68
                                'PLA  imp
                                sb.Append("move.b  (a6)+,ACC")
                            Case &H8A
                                'TXA imp
                                sb.Append("move.b  X,ACC")
                            Case &H98
                                'TYA  imp 
                                sb.Append("move.b  Y,ACC")
                            Case &HA0
                                'LDY  #
                                sb.Append("move.b #$" & Hex(m_NESMEMORY(iOffset + 1)) & ",Y")
                            Case &HA2
                                'LDX  #
                                sb.Append("move.b #$" & Hex(m_NESMEMORY(iOffset + 1)) & ",X")
                            Case &HA5
                                'LDA  zp
                                sb.Append("move.b $" & Hex(m_NESMEMORY(iOffset + 1)) & "(MEM),ACC")
                            Case &HA6
                                'LDX  zp
                                sb.Append("move.b $" & Hex(m_NESMEMORY(iOffset + 1)) & "(MEM),X")
                            Case &HA8
                                'TAY  imp 
                                sb.Append("move.b  ACC,Y")
                            Case &HA9
                                'LDA  #
                                sb.Append("move.b #$" & Hex(m_NESMEMORY(iOffset + 1)) & ",ACC")
                            Case &HAA
                                'TAX  imp
                                sb.Append("move.b  ACC,X")
                            Case &HC9
                                'CMP  #
                                sb.Append("cmp.b #$" & Hex(m_NESMEMORY(iOffset + 1)) & ",ACC")
                            Case &HCA
                                'DEX  imp
                                sb.Append("subq.b #1,x")
                            Case &H78
                                'SEI  imp
                                sb.Append("nop")
                            Case &H84
                                'STY  zp
                                sb.Append("move.b Y,$" & Hex(m_NESMEMORY(iOffset + 1)) & "(MEM)")
                            Case &H85
                                'STA  zp
                                sb.Append("move.b ACC,$" & Hex(m_NESMEMORY(iOffset + 1)) & "(MEM)")
                            Case &HC6
                                'DEC  zp
                                sb.Append("sub.b #1,$" & Hex(m_NESMEMORY(iOffset + 1)) & "(MEM)")
                            Case &HC8
                                'INY  imp
                                sb.Append("addq.b #1,Y")
                            Case &H88
                                'DEY  imp
                                sb.Append("subq.b #1,y")
                            Case &HE6
                                'INC  zp
                                sb.Append("add.b #1,$" & Hex(m_NESMEMORY(iOffset + 1)) & "(MEM)")
                            Case &HF6
                                'INC  zp,X
                                sb.Append("add.b #1,$" & Hex(m_NESMEMORY(iOffset + 1)) & "(MEM,x)")
                            Case &HD8
                                'CLD  imp 
                                sb.Append("nop")

                            Case Else
                                bOutput = 0
                        End Select

                        If (bOutput = 1) Then sb.Append(vbTab + ";** ")

                    End If

                    sb.Append(mnemonicLookup(opcode))

                    ' The instruction length comes from oplengthLookup further down.
                    iAddrMode = opaddrmodeLookup(opcode)

                    Select Case iAddrMode
                        Case IMPL
                            'no mode specified, or push/pop, pha,php,pla,plp
                            If opcode = &H40 Or opcode = &H60 Or opcode = &H4C Then
                                sb.Append(vbCrLf & ";-----------------------" & vbCrLf)
                            End If
                        Case IMMD
                            iValue = m_NESMEMORY(iOffset + 1)

                            ' Values 0-9 are printed in decimal without $, larger ones in unpadded
                            ' hex: 9 prints #9, 10 prints #$A.
                            If iValue < 10 Then
                                sb.Append(" #" & iValue.ToString)
                            Else
                                sb.Append(" #$" & Hex(iValue))
                            End If


                        Case ZERO
                            ' Zero-page operands use unpadded hex, so address 5 prints $5, while
                            ' the indirect modes below use two padded digits through Read8Bit.
                            sb.Append(" $" & Hex(m_NESMEMORY(iOffset + 1)))
                        Case ZERX
                            sb.Append(" $" & Hex(m_NESMEMORY(iOffset + 1)) & ",x")
                        Case ZERY
                            sb.Append(" $" & Hex(m_NESMEMORY(iOffset + 1)) & ",y")
                        Case ABSL
                            sb.Append(PrintAddress(iOffset + 1))
                        Case ABSX 'ABSX
                            sb.Append(PrintAddress(iOffset + 1) & ",x")
                        Case ABSY 'ABSY
                            sb.Append(PrintAddress(iOffset + 1) & ",y")
                        Case INDR
                            sb.Append(" ($" & Read8Bit(iOffset + 2) & Read8Bit(iOffset + 1) & ")")
                        Case INDX
                            sb.Append(" ($" & Read8Bit(iOffset + 1) & "),x")
                        Case INDY
                            sb.Append(" ($" & Read8Bit(iOffset + 1) & "),y")
                        Case RELV
                            sb.Append(" ")
                            'relative
                            Dim iBranchOffset As Integer
                            Dim labelOffset As Integer
                            iBranchOffset = m_NESMEMORY(iOffset + 1)

                            ' Same target arithmetic as in ProcessCode. Without a label at the
                            ' target, $ is followed by the decimal distance from the branch
                            ' opcode: offset byte 3 prints $5 and byte $F0 prints $-14.
                            If iBranchOffset < 128 Then

                                labelOffset = iOffset + 2 + iBranchOffset


                                If isLabel(labelOffset) = True Then
                                    sb.Append("L" & Right("00" & Hex(labelOffset >> 8), 2) & Right("00" & Hex(labelOffset And &HFF), 2))
                                Else
                                    sb.Append("$" & (labelOffset - iOffset))

                                End If
                            Else
                                iBranchOffset = Not iBranchOffset

                                iBranchOffset = iBranchOffset And &H7F
                                labelOffset = iOffset - iBranchOffset + 1

                                If isLabel(labelOffset) = True Then
                                    sb.Append("L" & Right("00" & Hex(labelOffset >> 8), 2) & Right("00" & Hex(labelOffset And &HFF), 2))
                                Else
                                    sb.Append("$-" & (iOffset - labelOffset))

                                End If
                            End If
                    End Select
                    sb.Append(vbCrLf)
                    ' Advancing by the instruction length lands the next pass on the next opcode.
                    iOffset += oplengthLookup(opcode)
                End If
            ElseIf isData(iOffset) Then

                'write data bytes until the next non data byte

                If isLabel(iOffset) = True Then
                    sb.Append("L" & Right("00" & Hex(iOffset >> 8), 2) & Right("00" & Hex(iOffset And &HFF), 2) & ":" & vbCrLf)
                End If

                Dim sbTemp As New Text.StringBuilder
                Dim iByteCount As Integer = 1
                Dim iAsciiCount As Integer = 0
                Dim iBytesTillNextLabel As Integer = 0
                Dim bIsAscii As Boolean = True
                Dim iLocalOffset As Integer = iOffset
                Dim b As Integer = 0

                'fetch next byte
                b = m_NESMEMORY(iOffset)

                'test if character is valid ascii
                If asciiLookup(b) = False Then
                    'invalid ascii character
                    bIsAscii = False
                End If

                Select Case m_oSettings.OutputType
                    Case OUTPUTYPE.X816
                        sbTemp.Append(".DB $" & Right("00" & Hex(b), 2))
                    Case OUTPUTYPE.DASM
                        sbTemp.Append(vbTab & "DC.B $" & Right("00" & Hex(b), 2))
                End Select

                iOffset += 1

                ' The run continues only while the map byte is exactly DATA, so a labelled data
                ' byte, a pointer byte or code ends it and starts a new block with its own label
                ' line. i counts the bytes on the current line, so the first line holds the first
                ' byte plus 14 more.
                Dim i As Integer = 1
                'at most 15 bytes per line
                While iOffset < &HFFFF And m_map(iOffset) = DATATYPE.DATA

                    If i = 15 Then
                        sbTemp.Append(vbCrLf)

                        Select Case m_oSettings.OutputType
                            Case OUTPUTYPE.X816
                                sbTemp.Append(".DB ")
                            Case OUTPUTYPE.DASM
                                sbTemp.Append(vbTab & "DC.B ")
                        End Select

                        i = 1
                    Else
                        i += 1
                        sbTemp.Append(",")
                    End If

                    b = m_NESMEMORY(iOffset)
                    'test if character is valid ascii
                    If asciiLookup(b) = False Then
                        'invalid ascii character
                        bIsAscii = False
                    End If

                    sbTemp.Append("$" & Right("00" & Hex(b), 2))

                    iOffset += 1
                    iByteCount += 1
                End While
                sbTemp.Append(vbCrLf)

                ' Runs longer than 8 bytes get a size comment above them, e.g. ;20 bytes.
                If iByteCount > 8 Then sb.Append("    ;" & (iByteCount).ToString & " bytes" & vbCrLf)

                If bIsAscii = True And iByteCount >= 8 Then
                    sb.Append(sbTemp.ToString)
                Else
                    sb.Append(sbTemp.ToString)
                End If
            End If

        End While

        Return sb.ToString
    End Function

    ''' <summary>
    ''' Formats an absolute operand read little endian at Offset, with a leading space. For a ROM
    ''' address without its own label it tries, for l = 1 to 15, a label l bytes before it (printed
    ''' Lxxxx+l) and then one at the address plus 1 (printed Lxxxx-1). Example for $C012: a label at
    ''' $C011 gives LC011+1, otherwise one at $C013 gives LC013-1, otherwise one at $C010 gives
    ''' LC010+2. With no label in range it prints $C012, and RAM addresses always print raw.
    ''' </summary>
    Private Function PrintAddress(ByVal Offset As Integer) As String

        'prints an absolute address, as a label (with offset) where a label is near

        Dim sb As New System.Text.StringBuilder
        sb.Append(" ")

        'is high byte code or ram, if ram then print as regular $abcd address
        If m_NESMEMORY(Offset + 1) >= &H80 Then
            Dim offset2 As Integer
            offset2 = Read16Bit(Offset)
            'check for label at this offset
            If isLabel(offset2) = False Then

                'print label with offset if within 15 bytes

                For l = 1 To 15
                    If isLabel(offset2 - l) Then
                        'label found before address

                        offset2 = offset2 - l
                        sb.Append("L" & Right("00" & Hex(offset2 >> 8), 2) & Right("00" & Hex(offset2 And &HFF), 2))

                        sb.Append("+" & l)

                        Return sb.ToString

                    ElseIf isLabel(offset2 + 1) Then

                        'label found after address

                        offset2 = offset2 + l
                        sb.Append("L" & Right("00" & Hex(offset2 >> 8), 2) & Right("00" & Hex(offset2 And &HFF), 2))
                        sb.Append("-" & l)

                        Return sb.ToString
                    End If
                Next
                'print raw address
                sb.Append("$" & Read8Bit(Offset + 1) & Read8Bit(Offset))

            Else
                sb.Append("L" & Right("00" & Hex(m_NESMEMORY(Offset + 1)), 2) & Right("00" & Hex(m_NESMEMORY(Offset)), 2))
            End If
        Else 'ram address 
            sb.Append("$" & Read8Bit(Offset + 1) & Read8Bit(Offset))
        End If

        Return sb.ToString
    End Function
    ''' <summary>
    ''' Two uppercase hex digits, zero padded: 5 gives 05.
    ''' </summary>
    Private Function Read8Bit(ByVal Offset As Integer) As String
        Return Right("00" & Hex(m_NESMEMORY(Offset)), 2)
    End Function

    ''' <summary>
    ''' Four hex digits, zero padded: 49152 gives C000.
    ''' </summary>
    Private Function Int16ToHex(ByVal Data As Integer) As String
        Return Right("0000" & Hex(Data), 4)
    End Function

    ''' <summary>
    ''' Offset points at the low byte of an absolute operand. A ROM target that is not code gets a
    ''' LABEL bit unless a labelled data byte lies 1 to 3 bytes before it. An operand two bytes past
    ''' a labelled table therefore adds no label, and PrintAddress later prints it as Lxxxx+2. The
    ''' label goes only into m_map, not into LabelLookup.
    ''' </summary>
    Private Sub checkDataLabel(ByVal Offset As Integer)
        'if a rom address is not code, mark it as a label unless a data label is near

        If m_NESMEMORY(Offset + 1) >= &H80 Then
            Dim offset2 As Integer
            offset2 = Read16Bit(Offset)
            'check for code at this offset
            If isCode(offset2) = False Then

                'look for a label within 3 bytes

                For l = 1 To 3
                    If (offset2 - l) > 0 And isData(offset2 - l) And isLabel(offset2 - l) = True Then
                        'label found before address
                        Exit Sub
                    ElseIf (offset2 + l) < &H4000 And isData(offset2 + l) And (isLabel(offset2 + l) = True) Then   ' high byte should not be ram
                        Exit Sub
                    End If

                Next

                'no label found, add raw address label
                m_map(offset2) = m_map(offset2) Or DATATYPE.LABEL
            End If
        End If
    End Sub

    ''' <summary>
    ''' Below $4000 this reports False whatever the map says, so ProcessCode refuses any address
    ''' there that is already flagged as code, whether it is an instruction start or not.
    ''' </summary>
    Private Function isInstr(ByVal Offset As Integer) As Boolean

        If Offset < &H4000 Then Return False

        If (m_map(Offset) And DATATYPE.INSTR) = DATATYPE.INSTR Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Addresses outside 0-65535 report False instead of indexing past the array.
    ''' </summary>
    Private Function isPtr(ByVal Offset As Integer) As Boolean
        If Offset < 0 Or Offset > 65535 Then Return False

        If (m_map(Offset) And DATATYPE.PTR) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns label names for addresses from $8000 up, comma-separated without a trailing comma, for
    ''' example "L8010,LC000". Returns an empty string when there are none.
    ''' </summary>
    Public Function GetAllLabels() As String
        Dim s As String
        Dim sb As New System.Text.StringBuilder

        For i = 0 To 65535
            ' Only the LABEL bits in m_map are read, not LabelLookup; Hex needs no padding because
            ' every address from $8000 up has four digits.
            If isLabel(i) And i >= &H8000 Then
                sb.Append("L" & Hex(i) & ",")
            End If
        Next

        s = sb.ToString
        If Len(s) > 0 Then
            s = Mid(s, 1, Len(s) - 1)
        End If
        Return s
    End Function

    Private Function isLabel(ByVal Offset As Integer) As Boolean
        If (m_map(Offset) And DATATYPE.LABEL) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function


    Public Function isData(ByVal Offset As Integer) As Boolean

        If (m_map(Offset) And DATATYPE.DATA) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' A set CODE bit alone decides, whatever other bits the byte carries.
    ''' </summary>
    Public Function isCode(ByVal Offset As Integer) As Boolean

        If (m_map(Offset) And DATATYPE.CODE) = DATATYPE.CODE Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Little endian: bytes 00 C0 at Offset give $C000; Offset must be at most 65534.
    ''' </summary>
    Private Function Read16Bit(ByVal Offset As Integer) As Integer

        Return (m_NESMEMORY(Offset + 1) * 256) + m_NESMEMORY(Offset)
    End Function


    'opcodes

    Dim mnemonicLookup() As String = {"BRK", "ORA", "???", "???", "???", "ORA", "ASL", "???", _
    "PHP", "ORA", "ASL", "???", _
    "???", "ORA", "ASL", "???", _
    "BPL", "ORA", "???", "???", _
    "???", "ORA", "ASL", "???", _
    "CLC", "ORA", "???", "???", _
    "???", "ORA", "ASL", "???", _
    "JSR", "AND", "???", "???", _
    "BIT", "AND", "ROL", "???", _
    "PLP", "AND", "ROL", "???", _
    "BIT", "AND", "ROL", "???", _
    "BMI", "AND", "???", "???", _
    "???", "AND", "ROL", "???", _
    "SEC", "AND", "???", "???", _
    "???", "AND", "ROL", "???", _
    "RTI", "EOR", "???", "???", _
    "???", "EOR", "LSR", "???", _
    "PHA", "EOR", "LSR", "???", _
    "JMP", "EOR", "LSR", "???", _
    "BVC", "EOR", "???", "???", _
    "???", "EOR", "LSR", "???", _
    "CLI", "EOR", "???", "???", _
    "???", "EOR", "LSR", "???", _
    "RTS", "ADC", "???", "???", _
    "???", "ADC", "ROR", "???", _
    "PLA", "ADC", "ROR", "???", _
    "JMP", "ADC", "ROR", "???", _
    "BVS", "ADC", "???", "???", _
    "???", "ADC", "ROR", "???", _
    "SEI", "ADC", "???", "???", _
    "???", "ADC", "ROR", "???", _
    "???", "STA", "???", "???", _
    "STY", "STA", "STX", "???", _
    "DEY", "???", "TXA", "???", _
    "STY", "STA", "STX", "???", _
    "BCC", "STA", "???", "???", _
    "STY", "STA", "STX", "???", _
    "TYA", "STA", "TXS", "???", _
    "???", "STA", "???", "???", _
    "LDY", "LDA", "LDX", "???", _
    "LDY", "LDA", "LDX", "???", _
    "TAY", "LDA", "TAX", "???", _
    "LDY", "LDA", "LDX", "???", _
    "BCS", "LDA", "???", "???", _
    "LDY", "LDA", "LDX", "???", _
    "CLV", "LDA", "TSX", "???", _
    "LDY", "LDA", "LDX", "???", _
    "CPY", "CMP", "???", "???", _
    "CPY", "CMP", "DEC", "???", _
    "INY", "CMP", "DEX", "???", _
    "CPY", "CMP", "DEC", "???", _
    "BNE", "CMP", "???", "???", _
    "???", "CMP", "DEC", "???", _
    "CLD", "CMP", "???", "???", _
    "???", "CMP", "DEC", "???", _
    "CPX", "SBC", "???", "???", _
    "CPX", "SBC", "INC", "???", _
    "INX", "SBC", "NOP", "???", _
    "CPX", "SBC", "INC", "???", _
    "BEQ", "SBC", "???", "???", _
    "???", "SBC", "INC", "???", _
    "SED", "SBC", "???", "???", _
    "???", "SBC", "INC", "???"}


    ''' <summary>
    ''' Base cycle count per opcode, 256 entries indexed by the opcode byte; only CycleCount reads
    ''' it.
    ''' </summary>
    Dim opcycleLookup() As Integer = {7, 6, 0, 0, 0, 3, 5, 0, _
    3, 2, 2, 0, 0, 4, 6, 0, _
    2, 5, 0, 0, 0, 4, 6, 0, _
    2, 4, 0, 0, 0, 4, 7, 0, _
    6, 6, 0, 0, 3, 3, 5, 0, _
    4, 2, 2, 0, 4, 4, 6, 0, _
    2, 5, 0, 0, 0, 4, 6, 0, _
    2, 4, 0, 0, 0, 4, 7, 0, _
    6, 6, 0, 0, 0, 3, 5, 0, _
    3, 2, 2, 0, 3, 4, 6, 0, _
    2, 5, 0, 0, 0, 4, 6, 0, _
    2, 4, 0, 0, 0, 4, 7, 0, _
    6, 6, 0, 0, 0, 3, 5, 0, _
    4, 2, 2, 0, 5, 4, 6, 0, _
    2, 5, 0, 0, 0, 4, 6, 0, _
    2, 4, 0, 0, 0, 4, 7, 0, _
    0, 6, 0, 0, 3, 3, 3, 0, _
    2, 0, 2, 0, 4, 4, 4, 0, _
    2, 6, 0, 0, 4, 4, 4, 0, _
    2, 5, 2, 0, 0, 5, 0, 0, _
    2, 6, 2, 0, 3, 3, 3, 0, _
    2, 2, 2, 0, 4, 4, 4, 0, _
    2, 5, 0, 0, 4, 4, 4, 0, _
    2, 4, 2, 0, 4, 4, 4, 0, _
    2, 6, 0, 0, 3, 3, 5, 0, _
    2, 2, 2, 0, 4, 4, 6, 0, _
    2, 5, 0, 0, 0, 4, 6, 0, _
    2, 4, 0, 0, 0, 4, 7, 0, _
    2, 6, 0, 0, 3, 3, 5, 0, _
    2, 2, 2, 0, 4, 4, 6, 0, _
    2, 5, 0, 0, 0, 4, 6, 0, _
    2, 4, 0, 0, 0, 4, 7, 0}


    ''' <summary>
    ''' One entry per byte value; a zero entry makes Disassemble's text check fail for that byte.
    ''' </summary>
    Dim asciiLookup() As Integer = {1, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 1, _
    1, 1, 1, 1, _
    1, 1, 1, 1, _
    1, 1, 1, 1, _
    1, 1, 1, 1, _
    1, 1, 1, 1, _
    1, 1, 1, 1, _
    1, 1, 1, 1, _
    1, 1, 1, 1, _
    1, 1, 1, 1, _
    1, 1, 1, 1, _
    1, 1, 1, 1, _
    1, 1, 1, 1, _
    1, 1, 1, 1, _
    1, 1, 1, 1, _
    1, 1, 1, 1, _
    1, 1, 1, 1, _
    1, 1, 1, 1, _
    1, 1, 1, 1, _
    1, 1, 1, 1, _
    1, 1, 1, 1, _
    1, 1, 1, 1, _
    1, 1, 1, 1, _
    1, 1, 1, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0, 0, 0, _
    0, 0}

    ''' <summary>
    ''' Instruction length in bytes per opcode. A 0 entry is how ProcessCode recognises an undefined
    ''' opcode, and Disassemble and CycleCount also advance by these lengths.
    ''' </summary>
    Dim oplengthLookup() As Integer = {1, 2, 0, 0, 0, 2, 2, 0, _
   1, 2, 1, 0, 0, 3, 3, 0, _
   2, 2, 0, 0, 0, 2, 2, 0, _
   1, 3, 0, 0, 0, 3, 3, 0, _
   3, 2, 0, 0, 2, 2, 2, 0, _
   1, 2, 1, 0, 3, 3, 3, 0, _
   2, 2, 0, 0, 0, 2, 2, 0, _
   1, 3, 0, 0, 0, 3, 3, 0, _
   1, 2, 0, 0, 0, 2, 2, 0, _
   1, 2, 1, 0, 3, 3, 3, 0, _
   2, 2, 0, 0, 0, 2, 2, 0, _
   1, 3, 0, 0, 0, 3, 3, 0, _
   1, 2, 0, 0, 0, 2, 2, 0, _
   1, 2, 1, 0, 3, 3, 3, 0, _
   2, 2, 0, 0, 0, 2, 2, 0, _
   1, 3, 0, 0, 0, 3, 3, 0, _
   0, 2, 0, 0, 2, 2, 2, 0, _
   1, 1, 1, 0, 3, 3, 3, 0, _
   2, 2, 0, 0, 2, 2, 2, 0, _
   1, 3, 1, 0, 0, 3, 0, 0, _
   2, 2, 2, 0, 2, 2, 2, 0, _
   1, 2, 1, 0, 3, 3, 3, 0, _
   2, 2, 0, 0, 2, 2, 2, 0, _
   1, 3, 1, 0, 3, 3, 3, 0, _
   2, 2, 0, 0, 2, 2, 2, 0, _
   1, 2, 1, 0, 3, 3, 3, 0, _
   2, 2, 0, 0, 0, 2, 2, 0, _
   1, 3, 0, 0, 0, 3, 3, 0, _
   2, 2, 0, 0, 2, 2, 2, 0, _
   1, 2, 1, 0, 3, 3, 3, 0, _
   2, 2, 0, 0, 0, 2, 2, 0, _
   1, 3, 0, 0, 0, 3, 3, 0}

    ''' <summary>
    ''' Addressing mode per opcode, built from the mode fields declared above; it decides how
    ''' Disassemble prints the operand, and UNDF entries print only the mnemonic.
    ''' </summary>
    Dim opaddrmodeLookup() As Integer = {UNDF, INDX, UNDF, UNDF, UNDF, ZERO, ZERO, UNDF, _
           IMPL, IMMD, IMPL, UNDF, UNDF, ABSL, ABSL, UNDF, _
           RELV, INDY, UNDF, UNDF, UNDF, ZERX, ZERX, UNDF, _
           IMPL, ABSY, UNDF, UNDF, UNDF, ABSX, ABSX, UNDF, _
           ABSL, INDX, UNDF, UNDF, ZERO, ZERO, ZERO, UNDF, _
           IMPL, IMMD, IMPL, UNDF, ABSL, ABSL, ABSL, UNDF, _
           RELV, INDY, UNDF, UNDF, UNDF, ZERX, ZERX, UNDF, _
           IMPL, ABSY, UNDF, UNDF, UNDF, ABSX, ABSX, UNDF, _
           IMPL, INDX, UNDF, UNDF, UNDF, ZERO, ZERO, UNDF, _
           IMPL, IMMD, IMPL, UNDF, ABSL, ABSL, ABSL, UNDF, _
           RELV, INDY, UNDF, UNDF, UNDF, ZERX, ZERX, UNDF, _
           IMPL, ABSY, UNDF, UNDF, UNDF, ABSX, ABSX, UNDF, _
           IMPL, INDX, UNDF, UNDF, UNDF, ZERO, ZERO, UNDF, _
           IMPL, IMMD, IMPL, UNDF, INDR, ABSL, ABSL, UNDF, _
           RELV, INDY, UNDF, UNDF, UNDF, ZERX, ZERX, UNDF, _
           IMPL, ABSY, UNDF, UNDF, UNDF, ABSX, ABSX, UNDF, _
           UNDF, INDX, UNDF, UNDF, ZERO, ZERO, ZERO, UNDF, _
           IMPL, UNDF, IMPL, UNDF, ABSL, ABSL, ABSL, UNDF, _
           RELV, INDY, UNDF, UNDF, ZERX, ZERX, ZERY, UNDF, _
           IMPL, ABSY, IMPL, UNDF, UNDF, ABSX, UNDF, UNDF, _
           IMMD, INDX, IMMD, UNDF, ZERO, ZERO, ZERO, UNDF, _
           IMPL, IMMD, IMPL, UNDF, ABSL, ABSL, ABSL, UNDF, _
           RELV, INDY, UNDF, UNDF, ZERX, ZERX, ZERY, UNDF, _
           IMPL, ABSY, IMPL, UNDF, ABSX, ABSX, ABSY, UNDF, _
           IMMD, INDX, UNDF, UNDF, ZERO, ZERO, ZERO, UNDF, _
           IMPL, IMMD, IMPL, UNDF, ABSL, ABSL, ABSL, UNDF, _
           RELV, INDY, UNDF, UNDF, UNDF, ZERX, ZERX, UNDF, _
           IMPL, ABSY, UNDF, UNDF, UNDF, ABSX, ABSX, UNDF, _
           IMMD, INDX, UNDF, UNDF, ZERO, ZERO, ZERO, UNDF, _
           IMPL, IMMD, IMPL, UNDF, ABSL, ABSL, ABSL, UNDF, _
           RELV, INDY, UNDF, UNDF, UNDF, ZERX, ZERX, UNDF, _
           IMPL, ABSY, UNDF, UNDF, UNDF, ABSX, ABSX, UNDF}
End Class
