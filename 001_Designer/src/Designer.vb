' Runs a drawing canvas: mouse and key handlers create, select, move, resize, rotate, fill, delete
' and restore shape records, and Draw repaints them onto an off-screen bitmap twice the panel's
' size, then copies that bitmap onto the panel. The owning Principal supplies the current tool in
' nMode, the design settings and the resize flags, and most handlers branch on that mode.
' Committed records live in lstDrawObject. lstTempDrawObject holds previews that last one Draw,
' lstSelDrawObject holds the selection, which is drawn again with its handles, and
' lstRedoDrawObject holds deleted records for Ctrl+Z. Records are matched across the lists by
' name, so an edit removes the entry with that name and adds the updated one; SalvaProgetto and
' LoadProject write and read the drawing as flat XML.
Imports System.Drawing.Drawing2D
Imports System.Xml


Public Class Designer

    ''' <summary>
    ''' Off-screen canvas that every Draw clears and repaints before copying it to the panel;
    ''' getBitmap hands out this same bitmap, so its content is whatever the last Draw left.
    ''' </summary>
    Private bm As Bitmap
    ''' <summary>
    ''' View transform set on g at the start of each Draw. ZoomP and ZoomM scale it, the E and K
    ''' keys rotate it and Space resets it. Draw also restores it after each rotated object, so one
    ''' object's rotation does not carry into the next.
    ''' </summary>
    Private gmatrix As New Matrix
    Private gmatrixIma As New Matrix
    ''' <summary>
    ''' True from a left-button MouseDown until MouseUp; it gates the marquee, drag-moving, shape
    ''' previews and the coordinate label drawn by drawPosition.
    ''' </summary>
    Private bMouseDown As Boolean
    Private mousePoint As Point

    Public bInResize As Boolean = False

    ''' <summary>
    ''' Shared by DrawCursorAll and DrawCursor, which set their own DashStyle before each use, so
    ''' neither depends on the style the other left.
    ''' </summary>
    Private penSel As New Pen(Principal.colorMenuCursor)
    Private penSelMenu As New Pen(Principal.colorMenuCursor)
    ''' <summary>
    ''' The record being built. MouseDown seeds X1 and a name, MouseMove moves X2 and queues it as a
    ''' preview, and MouseUp completes and commits it. editTextLeave and the Image case of Update
    ''' use it the same way.
    ''' </summary>
    Public ptObjectC As ptObject
    ''' <summary>
    ''' Chosen by MouseMove when the cursor hovers a resize handle of the single selected object;
    ''' MouseUp commits it and then clears its name, and Update resets it whenever no resize is in
    ''' progress.
    ''' </summary>
    Public objResize As ptObject   'Oggetto da ridimensionare
    Public lstDrawObject As New List(Of ptObject)    ' Collezione oggetti da disegnare
    Public lstRedoDrawObject As New List(Of ptObject)  'Collezione oggetti eliminati 
    Public lstTempDrawObject As New ArrayList    'Collezione temporanea oggetti da disegnare
    ''' <summary>
    ''' Every entry gets a dotted box from DrawCursor; the handles, the popup zone and the rotate
    ''' buttons appear only when it holds exactly one record. Draw empties it after a deletion.
    ''' </summary>
    Public lstSelDrawObject As New List(Of ptObject)
    ''' <summary>
    ''' Snapshot taken by CopySelectedObject and emptied by PasteCopiedObject, so each copy can be
    ''' pasted once.
    ''' </summary>
    Public lstCopiedSelDrawObject As New ArrayList

    ''' <summary>
    ''' Holds one PointF per left click while nMode is Curve; Draw previews them and
    ''' FinalizeCurveDraw turns them into a single Curve record.
    ''' </summary>
    Public lstCurveDrawObject As New ArrayList  ' punti che compongono una curva
    Private lstSelUpdDrawObject As New ArrayList  'Collezione temporanea selezione oggetti
    Private ptSelAll As Point ' punto iniziale rettangolo di selezione
    Private ptSelAllF As Point  ' punto finale rettangolo di selezione
    ''' <summary>
    ''' Set only when MouseDown hits nothing while the selection is empty; MouseMove grows the
    ''' marquee only while it is True, otherwise a drag moves the selection.
    ''' </summary>
    Private bInSelect As Boolean

    ''' <summary>
    ''' Zero in either coordinate means there is no previous position yet, so the first MouseMove of
    ''' a drag computes a movement of 0 on that axis.
    ''' </summary>
    Private oldLocation As Point  'Ultima locazione per disegnare il rettangolo di selezione ed il movimento
    ''' <summary>
    ''' Floating box for typing a label; it is shown at the click point in label mode, and Enter, a
    ''' second click or losing focus commits it through editTextLeave.
    ''' </summary>
    Public editText As New TextBox
    ''' <summary>
    ''' The owning form: it holds the Design panel, nMode, the design, application and object
    ''' settings, the resize flags and the loaded image.
    ''' </summary>
    Private source As Principal
    ''' <summary>
    ''' Created anew by every Draw from bm; the Draw helpers and drawImageRot paint through
    ''' whichever Graphics the last Draw left here.
    ''' </summary>
    Private g As Graphics
    ''' <summary>
    ''' Set while Control is held and cleared on key-up and on every MouseUp; KeyDown needs it for
    ''' Ctrl+Z, and MouseDown forces it on in the two multipart modes.
    ''' </summary>
    Private ctrlKey As Boolean = False
    ''' <summary>
    ''' Bitmap-coordinate click point in paint-bucket mode. Draw consumes it and resets it to the
    ''' empty point, which stands for "no pending fill".
    ''' </summary>
    Private ptFill As Point
    ''' <summary>
    ''' Loaded once at construction from a cursor file resolved against the working directory.
    ''' </summary>
    Private cursorFill As New Cursor("bucket.cur")

    ''' <summary>
    ''' Scroll offsets of the Design panel, added to every mouse position to turn panel coordinates
    ''' into bitmap coordinates: a click at x 100 with the panel scrolled 300 right lands at x 400.
    ''' </summary>
    Private HscrollX As Integer = 0
    Private VscrollY As Integer = 0
    Private ANGLE_ROTATION = 180
    ''' <summary>
    ''' Angles in radians computed by Rotate; only the first two slots are read.
    ''' </summary>
    Private tline(2) As Double
    ''' <summary>
    ''' Degrees-to-radians factor with pi taken as 3.1415: 2 × 3.1415 / 360 ≈ 0.0174528, so 73
    ''' degrees becomes about 1.27405.
    ''' </summary>
    Private Const theta = 2 * 3.1415 / 360.0
    ''' <summary>
    ''' Mouse movement since the previous MouseMove of a drag, computed in MouseMove and read by
    ''' CalcolaNewPointInMoveSelection to shift the selected records.
    ''' </summary>
    Private diffX As Integer
    Private diffY As Integer

    ''' <summary>
    ''' Style popup for the single selected record. MouseMove opens it when the cursor rests on the
    ''' top-right handle, and the next left MouseDown closes it and takes back the edited record.
    ''' </summary>
    Private poMenu As PopupMenu
    'Variabile che contiene vera nel caso in cui 
    'il disegno di una curva sia terminato anche se il cursore sembra sia ancora dentro
    Public bFinalizeDrawCurve As Boolean = False

    ''' <summary>
    ''' Pixel table read by DrawRotateObjectRight: records separated by ";", each holding x, y and
    ''' then red, green and blue, all separated by commas. The string ends with ";", so its last
    ''' split element is empty.
    ''' </summary>
    Private cursorTurnLeft As String = "8,0, 202, 202, 202;9,0, 189, 189, 189;10,0, 167, 167, 167;11,0, 193, 193, 193;12,0, 204, 204, 204;13,0, 212, 212, 212;5,1, 205, 205, 205;6,1, 166, 166, 166;7,1, 154, 154, 154;8,1, 161, 161, 161;9,1, 156, 156, 156;10,1, 161, 161, 161;11,1, 164, 164, 164;12,1, 153, 153, 153;13,1, 163, 163, 163;14,1, 161, 161, 161;15,1, 200, 200, 200;4,2, 188, 188, 188;5,2, 161, 161, 161;6,2, 163, 163, 163;7,2, 190, 190, 190;8,2, 206, 206, 206;9,2, 223, 223, 223;10,2, 225, 225, 225;11,2, 213, 213, 213;12,2, 209, 209, 209;13,2, 190, 190, 190;14,2, 156, 156, 156;15,2, 163, 163, 163;16,2, 193, 193, 193;3,3, 167, 167, 167;4,3, 151, 151, 151;5,3, 181, 181, 181;6,3, 220, 220, 220;7,3, 246, 246, 246;8,3, 244, 244, 244;9,3, 241, 241, 241;10,3, 225, 225, 225;11,3, 240, 240, 240;12,3, 248, 248, 248;13,3, 247, 247, 247;14,3, 226, 226, 226;15,3, 184, 184, 184;16,3, 158, 158, 158;17,3, 167, 167, 167;2,4, 193, 193, 193;3,4, 158, 158, 158;4,4, 187, 187, 187;5,4, 239, 239, 239;6,4, 251, 251, 251;7,4, 211, 211, 211;8,4, 186, 186, 186;9,4, 167, 167, 167;10,4, 169, 169, 169;11,4, 160, 160, 160;12,4, 182, 182, 182;13,4, 222, 222, 222;14,4, 251, 251, 251;15,4, 228, 228, 228;16,4, 187, 187, 187;17,4, 151, 151, 151;18,4, 188, 188, 188;2,5, 163, 163, 163;3,5, 184, 184, 184;4,5, 228, 228, 228;5,5, 230, 230, 230;6,5, 190, 190, 190;7,5, 162, 162, 162;8,5, 158, 158, 158;9,5, 167, 167, 167;10,5, 180, 180, 180;11,5, 154, 154, 154;12,5, 153, 153, 153;13,5, 152, 152, 152;14,5, 182, 182, 182;15,5, 230, 230, 230;16,5, 239, 239, 239;17,5, 181, 181, 181;18,5, 161, 161, 161;1,6, 161, 161, 161;2,6, 156, 156, 156;3,6, 226, 226, 226;4,6, 251, 251, 251;5,6, 181, 181, 181;6,6, 157, 157, 157;7,6, 180, 180, 180;8,6, 217, 217, 217;9,6, 235, 235, 235;10,6, 242, 242, 242;11,6, 248, 248, 248;12,6, 208, 208, 208;13,6, 166, 166, 166;14,6, 157, 157, 157;15,6, 190, 190, 190;16,6, 251, 251, 251;17,6, 220, 220, 220;18,6, 163, 163, 163;19,6, 166, 166, 166;0,7, 212, 212, 212;1,7, 163, 163, 163;2,7, 190, 190, 190;3,7, 247, 247, 247;4,7, 222, 222, 222;5,7, 151, 151, 151;6,7, 166, 166, 166;7,7, 238, 238, 238;8,7, 254, 254, 254;13,7, 238, 238, 238;14,7, 180, 180, 180;15,7, 162, 162, 162;16,7, 211, 211, 211;17,7, 246, 246, 246;18,7, 190, 190, 190;19,7, 154, 154, 154;20,7, 221, 221, 221;0,8, 204, 204, 204;1,8, 153, 153, 153;2,8, 209, 209, 209;3,8, 248, 248, 248;4,8, 181, 181, 181;5,8, 153, 153, 153;6,8, 208, 208, 208;11,8, 214, 214, 214;12,8, 235, 235, 235;13,8, 254, 254, 254;14,8, 217, 217, 217;15,8, 158, 158, 158;16,8, 186, 186, 186;17,8, 244, 244, 244;18,8, 206, 206, 206;19,8, 161, 161, 161;20,8, 202, 202, 202;0,9, 193, 193, 193;1,9, 164, 164, 164;2,9, 213, 213, 213;3,9, 240, 240, 240;4,9, 160, 160, 160;5,9, 154, 154, 154;6,9, 248, 248, 248;11,9, 192, 192, 192;12,9, 187, 187, 187;13,9, 207, 207, 207;14,9, 211, 211, 211;15,9, 164, 164, 164;16,9, 167, 167, 167;17,9, 241, 241, 241;18,9, 223, 223, 223;19,9, 156, 156, 156;20,9, 189, 189, 189;0,10, 167, 167, 167;1,10, 161, 161, 161;2,10, 225, 225, 225;3,10, 225, 225, 225;4,10, 169, 169, 169;5,10, 180, 180, 180;6,10, 242, 242, 242;11,10, 201, 201, 201;12,10, 153, 153, 153;13,10, 160, 160, 160;14,10, 174, 174, 174;15,10, 164, 164, 164;16,10, 169, 169, 169;17,10, 225, 225, 225;18,10, 225, 225, 225;19,10, 161, 161, 161;20,10, 167, 167, 167;0,11, 189, 189, 189;1,11, 156, 156, 156;2,11, 223, 223, 223;3,11, 241, 241, 241;4,11, 167, 167, 167;5,11, 167, 167, 167;6,11, 235, 235, 235;11,11, 226, 226, 226;12,11, 158, 158, 158;13,11, 156, 156, 156;14,11, 167, 167, 167;15,11, 150, 150, 150;16,11, 159, 159, 159;17,11, 240, 240, 240;18,11, 213, 213, 213;19,11, 164, 164, 164;20,11, 193, 193, 193;0,12, 202, 202, 202;1,12, 161, 161, 161;2,12, 206, 206, 206;3,12, 244, 244, 244;4,12, 186, 186, 186;5,12, 158, 158, 158;6,12, 217, 217, 217;11,12, 244, 244, 244;12,12, 182, 182, 182;13,12, 167, 167, 167;14,12, 186, 186, 186;15,12, 152, 152, 152;16,12, 181, 181, 181;17,12, 248, 248, 248;18,12, 209, 209, 209;19,12, 151, 151, 151;20,12, 181, 181, 181;21,12, 226, 226, 226;0,13, 221, 221, 221;1,13, 154, 154, 154;2,13, 190, 190, 190;3,13, 246, 246, 246;4,13, 211, 211, 211;5,13, 162, 162, 162;6,13, 180, 180, 180;7,13, 238, 238, 238;11,13, 253, 253, 253;12,13, 224, 224, 224;13,13, 161, 161, 161;14,13, 219, 219, 219;15,13, 230, 230, 230;16,13, 234, 234, 234;17,13, 248, 248, 248;18,13, 191, 191, 191;19,13, 151, 151, 151;20,13, 157, 157, 157;21,13, 181, 181, 181;22,13, 201, 201, 201;23,13, 222, 222, 222;1,14, 166, 166, 166;2,14, 163, 163, 163;3,14, 220, 220, 220;4,14, 251, 251, 251;5,14, 190, 190, 190;6,14, 157, 157, 157;7,14, 166, 166, 166;8,14, 208, 208, 208;9,14, 248, 248, 248;10,14, 242, 242, 242;11,14, 246, 246, 246;12,14, 238, 238, 238;13,14, 176, 176, 176;14,14, 173, 173, 173;15,14, 240, 240, 240;17,14, 254, 254, 254;18,14, 207, 207, 207;19,14, 166, 166, 166;20,14, 177, 177, 177;21,14, 156, 156, 156;22,14, 153, 153, 153;23,14, 174, 174, 174;24,14, 199, 199, 199;1,15, 205, 205, 205;2,15, 161, 161, 161;3,15, 181, 181, 181;4,15, 239, 239, 239;5,15, 230, 230, 230;6,15, 182, 182, 182;7,15, 152, 152, 152;8,15, 153, 153, 153;9,15, 157, 157, 157;10,15, 180, 180, 180;11,15, 210, 210, 210;12,15, 246, 246, 246;13,15, 197, 197, 197;14,15, 150, 150, 150;15,15, 207, 207, 207;16,15, 247, 247, 247;17,15, 248, 248, 248;18,15, 235, 235, 235;19,15, 229, 229, 229;20,15, 182, 182, 182;21,15, 156, 156, 156;22,15, 150, 150, 150;23,15, 178, 178, 178;24,15, 207, 207, 207;2,16, 188, 188, 188;3,16, 151, 151, 151;4,16, 187, 187, 187;5,16, 228, 228, 228;6,16, 251, 251, 251;7,16, 222, 222, 222;8,16, 182, 182, 182;9,16, 161, 161, 161;10,16, 157, 157, 157;11,16, 172, 172, 172;12,16, 241, 241, 241;13,16, 229, 229, 229;14,16, 150, 150, 150;15,16, 176, 176, 176;16,16, 216, 216, 216;17,16, 189, 189, 189;18,16, 172, 172, 172;19,16, 157, 157, 157;20,16, 177, 177, 177;21,16, 190, 190, 190;22,16, 218, 218, 218;23,16, 238, 238, 238;3,17, 167, 167, 167;4,17, 158, 158, 158;5,17, 184, 184, 184;6,17, 226, 226, 226;7,17, 247, 247, 247;8,17, 248, 248, 248;9,17, 240, 240, 240;10,17, 182, 182, 182;11,17, 165, 165, 165;12,17, 231, 231, 231;14,17, 187, 187, 187;15,17, 151, 151, 151;16,17, 156, 156, 156;17,17, 160, 160, 160;18,17, 174, 174, 174;19,17, 208, 208, 208;4,18, 193, 193, 193;5,18, 159, 159, 159;6,18, 156, 156, 156;7,18, 190, 190, 190;8,18, 208, 208, 208;9,18, 208, 208, 208;10,18, 187, 187, 187;11,18, 155, 155, 155;12,18, 221, 221, 221;14,18, 216, 216, 216;15,18, 176, 176, 176;16,18, 193, 193, 193;17,18, 218, 218, 218;5,19, 164, 164, 164;6,19, 157, 157, 157;7,19, 159, 160, 160;8,19, 152, 152, 152;9,19, 161, 161, 161;10,19, 158, 158, 158;11,19, 153, 153, 153;12,19, 202, 202, 202;7,20, 207, 207, 207;8,20, 194, 194, 194;9,20, 186, 186, 186;10,20, 174, 174, 174;11,20, 188, 188, 188;12,20, 229, 229, 229;"

    ''' <summary>
    ''' Same "x,y, r, g, b;" record format, read by DrawRotateObjectLeft.
    ''' </summary>
    Private cursorTurnRight As String = "11,0, 212, 212, 212;12,0, 204, 204, 204;13,0, 193, 193, 193;14,0, 167, 167, 167;15,0, 189, 189, 189;16,0, 202, 202, 202;9,1, 200, 200, 200;10,1, 161, 161, 161;11,1, 163, 163, 163;12,1, 153, 153, 153;13,1, 164, 164, 164;14,1, 161, 161, 161;15,1, 156, 156, 156;16,1, 161, 161, 161;17,1, 154, 154, 154;18,1, 166, 166, 166;19,1, 205, 205, 205;8,2, 193, 193, 193;9,2, 163, 163, 163;10,2, 156, 156, 156;11,2, 190, 190, 190;12,2, 209, 209, 209;13,2, 213, 213, 213;14,2, 225, 225, 225;15,2, 223, 223, 223;16,2, 206, 206, 206;17,2, 190, 190, 190;18,2, 163, 163, 163;19,2, 161, 161, 161;20,2, 188, 188, 188;7,3, 167, 167, 167;8,3, 158, 158, 158;9,3, 184, 184, 184;10,3, 226, 226, 226;11,3, 247, 247, 247;12,3, 248, 248, 248;13,3, 240, 240, 240;14,3, 225, 225, 225;15,3, 241, 241, 241;16,3, 244, 244, 244;17,3, 246, 246, 246;18,3, 220, 220, 220;19,3, 181, 181, 181;20,3, 151, 151, 151;21,3, 167, 167, 167;6,4, 188, 188, 188;7,4, 151, 151, 151;8,4, 187, 187, 187;9,4, 228, 228, 228;10,4, 251, 251, 251;11,4, 222, 222, 222;12,4, 182, 182, 182;13,4, 160, 160, 160;14,4, 169, 169, 169;15,4, 167, 167, 167;16,4, 186, 186, 186;17,4, 211, 211, 211;18,4, 251, 251, 251;19,4, 239, 239, 239;20,4, 187, 187, 187;21,4, 158, 158, 158;22,4, 193, 193, 193;6,5, 161, 161, 161;7,5, 181, 181, 181;8,5, 239, 239, 239;9,5, 230, 230, 230;10,5, 182, 182, 182;11,5, 152, 152, 152;12,5, 153, 153, 153;13,5, 154, 154, 154;14,5, 180, 180, 180;15,5, 167, 167, 167;16,5, 158, 158, 158;17,5, 162, 162, 162;18,5, 190, 190, 190;19,5, 230, 230, 230;20,5, 228, 228, 228;21,5, 184, 184, 184;22,5, 163, 163, 163;5,6, 166, 166, 166;6,6, 163, 163, 163;7,6, 220, 220, 220;8,6, 251, 251, 251;9,6, 190, 190, 190;10,6, 157, 157, 157;11,6, 166, 166, 166;12,6, 208, 208, 208;13,6, 248, 248, 248;14,6, 242, 242, 242;15,6, 235, 235, 235;16,6, 217, 217, 217;17,6, 180, 180, 180;18,6, 157, 157, 157;19,6, 181, 181, 181;20,6, 251, 251, 251;21,6, 226, 226, 226;22,6, 156, 156, 156;23,6, 161, 161, 161;4,7, 221, 221, 221;5,7, 154, 154, 154;6,7, 190, 190, 190;7,7, 246, 246, 246;8,7, 211, 211, 211;9,7, 162, 162, 162;10,7, 180, 180, 180;11,7, 238, 238, 238;16,7, 254, 254, 254;17,7, 238, 238, 238;18,7, 166, 166, 166;19,7, 151, 151, 151;20,7, 222, 222, 222;21,7, 247, 247, 247;22,7, 190, 190, 190;23,7, 163, 163, 163;24,7, 212, 212, 212;4,8, 202, 202, 202;5,8, 161, 161, 161;6,8, 206, 206, 206;7,8, 244, 244, 244;8,8, 186, 186, 186;9,8, 158, 158, 158;10,8, 217, 217, 217;11,8, 254, 254, 254;12,8, 235, 235, 235;13,8, 214, 214, 214;18,8, 208, 208, 208;19,8, 153, 153, 153;20,8, 181, 181, 181;21,8, 248, 248, 248;22,8, 209, 209, 209;23,8, 153, 153, 153;24,8, 204, 204, 204;4,9, 189, 189, 189;5,9, 156, 156, 156;6,9, 223, 223, 223;7,9, 241, 241, 241;8,9, 167, 167, 167;9,9, 164, 164, 164;10,9, 211, 211, 211;11,9, 207, 207, 207;12,9, 187, 187, 187;13,9, 192, 192, 192;18,9, 248, 248, 248;19,9, 154, 154, 154;20,9, 160, 160, 160;21,9, 240, 240, 240;22,9, 213, 213, 213;23,9, 164, 164, 164;24,9, 193, 193, 193;4,10, 167, 167, 167;5,10, 161, 161, 161;6,10, 225, 225, 225;7,10, 225, 225, 225;8,10, 169, 169, 169;9,10, 164, 164, 164;10,10, 174, 174, 174;11,10, 160, 160, 160;12,10, 153, 153, 153;13,10, 201, 201, 201;18,10, 242, 242, 242;19,10, 180, 180, 180;20,10, 169, 169, 169;21,10, 225, 225, 225;22,10, 225, 225, 225;23,10, 161, 161, 161;24,10, 167, 167, 167;4,11, 193, 193, 193;5,11, 164, 164, 164;6,11, 213, 213, 213;7,11, 240, 240, 240;8,11, 159, 159, 159;9,11, 150, 150, 150;10,11, 167, 167, 167;11,11, 156, 156, 156;12,11, 158, 158, 158;13,11, 226, 226, 226;18,11, 235, 235, 235;19,11, 167, 167, 167;20,11, 167, 167, 167;21,11, 241, 241, 241;22,11, 223, 223, 223;23,11, 156, 156, 156;24,11, 189, 189, 189;3,12, 226, 226, 226;4,12, 181, 181, 181;5,12, 151, 151, 151;6,12, 209, 209, 209;7,12, 248, 248, 248;8,12, 181, 181, 181;9,12, 152, 152, 152;10,12, 186, 186, 186;11,12, 167, 167, 167;12,12, 182, 182, 182;13,12, 244, 244, 244;18,12, 217, 217, 217;19,12, 158, 158, 158;20,12, 186, 186, 186;21,12, 244, 244, 244;22,12, 206, 206, 206;23,12, 161, 161, 161;24,12, 202, 202, 202;1,13, 222, 222, 222;2,13, 201, 201, 201;3,13, 181, 181, 181;4,13, 157, 157, 157;5,13, 151, 151, 151;6,13, 191, 191, 191;7,13, 248, 248, 248;8,13, 234, 234, 234;9,13, 230, 230, 230;10,13, 219, 219, 219;11,13, 161, 161, 161;12,13, 224, 224, 224;13,13, 253, 253, 253;17,13, 238, 238, 238;18,13, 180, 180, 180;19,13, 162, 162, 162;20,13, 211, 211, 211;21,13, 246, 246, 246;22,13, 190, 190, 190;23,13, 154, 154, 154;24,13, 221, 221, 221;0,14, 199, 199, 199;1,14, 174, 174, 174;2,14, 153, 153, 153;3,14, 156, 156, 156;4,14, 177, 177, 177;5,14, 166, 166, 166;6,14, 207, 207, 207;7,14, 254, 254, 254;9,14, 240, 240, 240;10,14, 173, 173, 173;11,14, 176, 176, 176;12,14, 238, 238, 238;13,14, 246, 246, 246;14,14, 242, 242, 242;15,14, 248, 248, 248;16,14, 208, 208, 208;17,14, 166, 166, 166;18,14, 157, 157, 157;19,14, 190, 190, 190;20,14, 251, 251, 251;21,14, 220, 220, 220;22,14, 163, 163, 163;23,14, 166, 166, 166;0,15, 207, 207, 207;1,15, 178, 178, 178;2,15, 150, 150, 150;3,15, 156, 156, 156;4,15, 182, 182, 182;5,15, 229, 229, 229;6,15, 235, 235, 235;7,15, 248, 248, 248;8,15, 247, 247, 247;9,15, 207, 207, 207;10,15, 150, 150, 150;11,15, 197, 197, 197;12,15, 246, 246, 246;13,15, 210, 210, 210;14,15, 180, 180, 180;15,15, 157, 157, 157;16,15, 153, 153, 153;17,15, 152, 152, 152;18,15, 182, 182, 182;19,15, 230, 230, 230;20,15, 239, 239, 239;21,15, 181, 181, 181;22,15, 161, 161, 161;23,15, 205, 205, 205;1,16, 238, 238, 238;2,16, 218, 218, 218;3,16, 190, 190, 190;4,16, 177, 177, 177;5,16, 157, 157, 157;6,16, 172, 172, 172;7,16, 189, 189, 189;8,16, 216, 216, 216;9,16, 176, 176, 176;10,16, 150, 150, 150;11,16, 229, 229, 229;12,16, 241, 241, 241;13,16, 172, 172, 172;14,16, 157, 157, 157;15,16, 161, 161, 161;16,16, 182, 182, 182;17,16, 222, 222, 222;18,16, 251, 251, 251;19,16, 228, 228, 228;20,16, 187, 187, 187;21,16, 151, 151, 151;22,16, 188, 188, 188;5,17, 208, 208, 208;6,17, 174, 174, 174;7,17, 160, 160, 160;8,17, 156, 156, 156;9,17, 151, 151, 151;10,17, 187, 187, 187;12,17, 231, 231, 231;13,17, 165, 165, 165;14,17, 182, 182, 182;15,17, 240, 240, 240;16,17, 248, 248, 248;17,17, 247, 247, 247;18,17, 226, 226, 226;19,17, 184, 184, 184;20,17, 158, 158, 158;21,17, 167, 167, 167;7,18, 218, 218, 218;8,18, 193, 193, 193;9,18, 176, 176, 176;10,18, 216, 216, 216;12,18, 221, 221, 221;13,18, 155, 155, 155;14,18, 187, 187, 187;15,18, 208, 208, 208;16,18, 208, 208, 208;17,18, 190, 190, 190;18,18, 156, 156, 156;19,18, 159, 159, 159;20,18, 193, 193, 193;12,19, 202, 202, 202;13,19, 153, 153, 153;14,19, 158, 158, 158;15,19, 161, 161, 161;16,19, 152, 152, 152;17,19, 159, 160, 160;18,19, 157, 157, 157;19,19, 164, 164, 164;12,20, 229, 229, 229;13,20, 188, 188, 188;14,20, 174, 174, 174;15,20, 186, 186, 186;16,20, 194, 194, 194;17,20, 207, 207, 207;"

    ''' <summary>
    ''' Arrow instance that DrawArrow hands both arrow kinds to, together with g and the record.
    ''' </summary>
    Dim drawLineArrow As New Arrow

    ''' <summary>
    ''' Ties the text box and popup to the panel and allocates bm once, at twice the panel's width
    ''' and height at construction time; a 700×500 panel gives a 1400×1000 canvas, and bm is
    ''' assigned nowhere else in this class.
    ''' </summary>
    Sub New(ByRef _source As Principal)
        source = _source
        ' Starting in Clear mode means the first Update call empties the object lists and sets
        ' nMode to NONE.
        source.nMode = Tipo_Object.Clear

        editText.Name = "label"
        ' Fixed 800-pixel width; the box does not grow with the text typed into it.
        editText.Width = 800
        editText.ForeColor = source._designSettings.DesignForeColor
        editText.BackColor = source._designSettings.DesignBackColor
        editText.Font = New Font(source._designSettings.DesignFont.Name, source._designSettings.DesignFont.Size)
        editText.Visible = False
        editText.BorderStyle = BorderStyle.None

        AddHandler editText.Leave, AddressOf editTextLeave
        AddHandler editText.KeyDown, AddressOf editTextKeydown
        ' The box becomes a child of the Design panel, so it shows over the painted canvas.
        source.Design.Controls.Add(editText)

        poMenu = New PopupMenu(Me, source._appSettings.ApplicationBackColor, source._appSettings.ApplicationForeColor)

        ' 32-bit ARGB, the same format DrawImage and the texture brushes read from.
        bm = New Bitmap(source.Design.Width * 2, source.Design.Height * 2, Imaging.PixelFormat.Format32bppArgb)
        ' The screen's resolution, as Windows gives a new bitmap; the PDF's page size is read from it.
        bm.SetResolution(96, 96)
    End Sub

    '---------------------------------------------------------------------
    ' Ruota oggetto a sx o dx
    ' left = True -> a sinistra
    '        False -> a destra
    '---------------------------------------------------------------------
    Private Sub Rotate(ByVal left As Boolean)
        ' Base angle in degrees; it is added to k and the record's rotation to give each line
        ' end's angle.
        Dim s As Integer = 72
        ' With an empty selection nothing changes and nothing is redrawn.
        If lstSelDrawObject.Count > 0 Then
            For Each obj As ptObject In lstSelDrawObject
                ' Lines get fresh endpoints computed from XORIG1 and XORIG2, and images get a new
                ' rotation that is painted at once. Every other kind keeps its geometry and
                ' rotation, and is only re-placed in the lists below.
                Select Case obj.draw
                    Case Tipo_Object.singleLine
                        Dim k = 1
                        ' Rotate(True) adds 3 degrees and Rotate(False) subtracts 3; RuotaLeft
                        ' passes False and RuotaRight passes True.
                        obj.rotation = IIf(left, obj.rotation + 3, obj.rotation - 3)
                        For i = 0 To tline.Length - 1
                            ' With rotation 0, k is 1 and then 181, so the first two angles
                            ' are 73 and 253 degrees (times theta for radians), the two ends of
                            ' a diameter. Only tline(0) and tline(1) are used below, and each
                            ' Rotate call shifts both by 3 degrees.
                            tline(i) = theta * (s + k + obj.rotation)
                            k += 180
                        Next
                        Dim x0 As Integer
                        Dim y0 As Integer
                        ' Only the length and midpoint of the XORIG segment survive; its first
                        ' direction plays no part. With XORIG1 at (0,0) and XORIG2 at (60,80), the
                        ' length is 100, radialdistance 50 and the centre (30,40).
                        Dim radialdistance As Integer = Math.Sqrt(Math.Pow(obj.XORIG2.X - obj.XORIG1.X, 2) + Math.Pow(obj.XORIG2.Y - obj.XORIG1.Y, 2)) / 2
                        Dim center_x As Integer = obj.XORIG1.X + (obj.XORIG2.X - obj.XORIG1.X) / 2
                        Dim center_y As Integer = obj.XORIG1.Y + (obj.XORIG2.Y - obj.XORIG1.Y) / 2
                        ' x0 and y0 are the centre nudged by less than a pixel, then rounded to
                        ' whole numbers. At rotation 0, cos 73° ≈ 0.292 and sin 73° ≈ 0.956 give
                        ' x0 30 and y0 41, so X1 = (45, 89) and, at 253°, X2 = (15, -7). Because
                        ' XORIG never changes here, repeated turns do not pile up rounding.
                        x0 = center_x + Math.Cos(tline(0))
                        y0 = center_y + Math.Sin(tline(0))
                        obj.X1.X = x0 + CInt(radialdistance * Math.Cos(tline(0)))
                        obj.X1.Y = y0 + CInt(radialdistance * Math.Sin(tline(0)))
                        obj.X2.X = x0 + CInt(radialdistance * Math.Cos(tline(1)))
                        obj.X2.Y = y0 + CInt(radialdistance * Math.Sin(tline(1)))
                        ' The committed entry with the same name is dropped; the rotated record is
                        ' added at the end of lstDrawObject just below.
                        For Each pt As ptObject In lstDrawObject
                            If pt.name = obj.name Then
                                lstDrawObject.Remove(pt)
                                Exit For
                            End If
                        Next
                    Case Tipo_Object.Image
                        obj.rotation = IIf(left, obj.rotation + 3, obj.rotation - 3)
                        drawImageRot(obj)
                        For Each pt As ptObject In lstDrawObject
                            If pt.name = obj.name Then
                                lstDrawObject.Remove(pt)
                                Exit For
                            End If
                        Next
                    Case Else
                        For Each pt As ptObject In lstDrawObject
                            If pt.name = obj.name Then
                                lstDrawObject.Remove(pt)
                                Exit For
                            End If
                        Next
                End Select

                ' lstTempDrawObject serves here as scratch space to rebuild the selection; Draw
                ' also paints its entries as previews and then empties it.
                lstDrawObject.Add(obj)
                lstTempDrawObject.Add(obj)

            Next


            ' The selection is refilled with the updated records under the same names, and
            ' AddSelectionObject skips any name already present.
            lstSelDrawObject.Clear()
            For Each obj As ptObject In lstTempDrawObject
                AddSelectionObject(obj)
            Next

            ' Draw copies the bitmap to the panel at once; the Invalidate asks the panel to
            ' repaint as well.
            Draw()
            source.Design.Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Rotates the four corners of the X1–X2 box about its centre by rotation degrees and shifts
    ''' them so the rotated bounding box starts at X1. DrawImage then takes three of them as
    ''' upper-left, upper-right and lower-left. A 100×50 box at (200,100) turned 90 degrees gives
    ''' (200,200), (200,100) and (250,200). Brightness, contrast and gamma are not applied on this
    ''' path.
    ''' </summary>
    Public Sub drawImageRot(ByVal obj As ptObject)
        ' A failing statement, such as drawing a record without a bitmap, is skipped and the next
        ' one runs, so the routine never raises.
        On Error Resume Next
        Dim width As Single = obj.X2.X - obj.X1.X
        Dim height As Single = obj.X2.Y - obj.X1.Y


        Dim points() As Point = {
            New Point(obj.X1.X, obj.X1.Y),
            New Point(obj.X1.X + width, obj.X1.Y),
            New Point(obj.X1.X, obj.X1.Y + height),
            New Point(obj.X1.X + width, obj.X1.Y + height)}

        Dim center_x As Single = obj.X1.X + width / 2
        Dim center_y As Single = obj.X1.Y + height / 2

        ' Point holds integers, so each corner is rounded whenever a Single result is stored back
        ' into it.
        For j As Int64 = 0 To 3
            points(j).X -= center_x
            points(j).Y -= center_y
        Next j

        Dim theta As Single = CSng(CDbl(obj.rotation) * Math.PI / 180)
        Dim sin_theta As Single = CSng(Math.Sin(theta))
        Dim cos_theta As Single = CSng(Math.Cos(theta))
        Dim X As Single
        Dim Y As Single
        For j As Int64 = 0 To 3
            X = points(j).X
            Y = points(j).Y
            points(j).X = X * cos_theta + Y * sin_theta
            points(j).Y = -X * sin_theta + Y * cos_theta
        Next j

        Dim min_x As Single = points(0).X
        Dim min_y As Single = points(0).Y
        For j As Int64 = 1 To 3
            If min_x > points(j).X Then min_x = points(j).X
            If min_y > points(j).Y Then min_y = points(j).Y
        Next j

        For j As Int64 = 0 To 3
            points(j).X -= min_x
            points(j).Y -= min_y
            points(j).X += obj.X1.X
            points(j).Y += obj.X1.Y
        Next j
        ' Graphics.DrawImage with a point array expects exactly three points, the upper-left,
        ' upper-right and lower-left corners; the fourth corner follows from them.
        ReDim Preserve points(0 To 2)
        g.DrawImage(obj.bitmap, points)

    End Sub

    ''' <summary>
    ''' Rotate(False) subtracts 3 degrees.
    ''' </summary>
    Public Sub RuotaLeft()
        Rotate(False)
    End Sub
    ''' <summary>
    ''' Rotate(True) adds 3 degrees.
    ''' </summary>
    Public Sub RuotaRight()
        Rotate(True)
    End Sub

    ''' <summary>
    ''' Hit test in bitmap coordinates (mouse plus scroll). Labels use a box estimated from the
    ''' font, curves their recomputed bounding box, and other kinds the X1–X2 box in any corner
    ''' orientation. Every non-label box is shifted by rotation × 10 pixels, like the selection box
    ''' DrawCursor draws.
    ''' </summary>
    Private Function InRegion(ByVal e As MouseEventArgs, ByVal pt As ptObject)
        ' A horizontal 12-point "Hello" is tested as 12 × 5 + 10 = 70 pixels wide and 1.5 line
        ' heights tall; vertical text swaps the two sizes.
        If pt.draw = Tipo_Object.labelText Then
            If pt.directionText = "Vertical" Then
                If (e.Location.X + HscrollX) >= pt.X1.X And (e.Location.X + HscrollX) <= pt.X1.X + pt.font.GetHeight() * 3 / 2 And (e.Location.Y + VscrollY) > pt.X1.Y And (e.Location.Y + VscrollY) <= pt.X1.Y + pt.font.Size * Len(pt.text) + 10 Then
                    Return True
                Else
                    Return False
                End If
            Else
                If (e.Location.X + HscrollX) >= pt.X1.X And (e.Location.X + HscrollX) <= pt.X1.X + pt.font.Size * Len(pt.text) + 10 And (e.Location.Y + VscrollY) >= pt.X1.Y And (e.Location.Y + VscrollY) <= pt.X1.Y + pt.font.GetHeight() * 3 / 2 Then
                    Return True
                Else
                    Return False
                End If
            End If
        ElseIf pt.draw = Tipo_Object.Curve Then '  -> Il point X1 è sempre il più in alto a sx
            ' Recupera max/min point
            calcolaMinMaxCurve(pt)
            ' At rotation 3 the left edge moves 30 pixels left and the top and bottom edges 30
            ' pixels down.
            If (e.Location.X + HscrollX >= pt.X1.X - (pt.rotation * 10)) And (e.Location.X + HscrollX) <= pt.X2.X And
                (e.Location.Y + VscrollY >= pt.X1.Y + (pt.rotation * 10)) And (e.Location.Y + VscrollY) <= pt.X2.Y + (pt.rotation * 10) Then
                Return True
            Else
                Return False
            End If
        Else ' -> Il point X1 è sempre il più in alto a sx
            ' The four alternatives accept the point whether X2 lies right or left of X1 and above
            ' or below it, so a shape dragged up and to the left still hits.
            If ((((e.Location.X + HscrollX >= pt.X1.X - (pt.rotation * 10)) And (e.Location.Y + VscrollY >= pt.X1.Y + (pt.rotation * 10)) And (e.Location.Y + VscrollY <= pt.X2.Y + (pt.rotation * 10)) And (e.Location.X + HscrollX) <= pt.X2.X) Or
                ((e.Location.X + HscrollX >= pt.X1.X - (pt.rotation * 10)) And (e.Location.Y + VscrollY <= pt.X1.Y + (pt.rotation * 10)) And (e.Location.Y + VscrollY >= pt.X2.Y + (pt.rotation * 10)) And (e.Location.X + HscrollX) <= pt.X2.X) Or
                ((e.Location.X + HscrollX <= pt.X1.X - (pt.rotation * 10)) And (e.Location.Y + VscrollY <= pt.X1.Y + (pt.rotation * 10)) And (e.Location.Y + VscrollY >= pt.X2.Y + (pt.rotation * 10)) And (e.Location.X + HscrollX) >= pt.X2.X) Or
                ((e.Location.X + HscrollX <= pt.X1.X - (pt.rotation * 10)) And (e.Location.Y + VscrollY >= pt.X1.Y + (pt.rotation * 10)) And (e.Location.Y + VscrollY <= pt.X2.Y + (pt.rotation * 10)) And (e.Location.X + HscrollX) >= pt.X2.X))) Then
                Return True

            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the first record in list order whose X1–X2 box contains the point, in any corner
    ''' orientation, or Nothing when none does; Draw then checks the returned name.
    ''' </summary>
    Private Function GetObjPointToFill(ByVal ptClicked As Point) As ptObject
        For Each pt As ptObject In lstDrawObject
            ' The comparisons are strict, so a click exactly on a box edge does not match that
            ' record.
            If (ptClicked.X > pt.X1.X And ptClicked.Y > pt.X1.Y And ptClicked.Y < pt.X2.Y And ptClicked.X < pt.X2.X) Or
                (ptClicked.X > pt.X1.X And ptClicked.Y < pt.X1.Y And ptClicked.Y > pt.X2.Y And ptClicked.X < pt.X2.X) Or
                (ptClicked.X < pt.X1.X And ptClicked.Y < pt.X1.Y And ptClicked.Y > pt.X2.Y And ptClicked.X > pt.X2.X) Or
                (ptClicked.X < pt.X1.X And ptClicked.Y > pt.X1.Y And ptClicked.Y < pt.X2.Y And ptClicked.X > pt.X2.X) Then
                Return pt
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Dotted grey lines every 20 pixels across the whole bitmap: a 500-pixel-wide panel gives
    ''' verticals at 0, 20, … 1000, 51 in all. Draw calls it after the shapes, so the grid lies over
    ''' them.
    ''' </summary>
    Private Sub DrawGrid(ByRef g As Graphics)

        Dim dash As New Pen(System.Drawing.Color.Gray)

        dash.DashStyle = Drawing2D.DashStyle.Dot
        For i As Integer = 0 To source.Design.Width * 2 Step 20
            g.DrawLine(dash, i, 0, i, source.Design.Height * 2)
        Next
        For i As Integer = 0 To source.Design.Height * 2 Step 20
            g.DrawLine(dash, 0, i, source.Design.Width * 2, i)
        Next

    End Sub

    ''' <summary>
    ''' Marquee from the press point ptSelAll to the current point ptSelAllF; its width and height
    ''' are the plain differences, so they are positive only when the drag goes right and down.
    ''' </summary>
    Private Sub DrawCursorAll(ByRef g As Graphics)

        penSel.DashStyle = Drawing2D.DashStyle.DashDotDot
        g.DrawRectangle(penSel, ptSelAll.X, ptSelAll.Y, ptSelAllF.X - ptSelAll.X, ptSelAllF.Y - ptSelAll.Y)

    End Sub

    ' aggiunge 10 a width altrimetni c'è la spunta del testo se anche se ci sta
    Private Function MeasureDisplayStringWidth(ByVal txt As String, ByVal font As Font) As Integer
        ' MouseDown adds another 10 on top of this when it sizes a label, 20 pixels of margin in
        ' all.
        Return TextRenderer.MeasureText(txt, font).Width + 10
    End Function

    ''' <summary>
    ''' Dotted box 5 pixels outside the record, shifted rotation × 10 pixels left and down; for X1
    ''' (100,100), X2 (200,150) and rotation 0 it is at (95,95), 110 by 60. It then adds the handles
    ''' and, except for bolts and ellipses, both rotate buttons.
    ''' </summary>
    Private Sub DrawCursor(ByRef g As Graphics, ByRef pt As ptObject)

        ' Reset on every call because DrawCursorAll leaves penSel with a different dash style.
        penSel.DashStyle = Drawing2D.DashStyle.Dot
        penSel.Width = 1.0F

        If pt.draw = Tipo_Object.labelText Then
            If pt.directionText = "Vertical" Then
                g.DrawRectangle(penSel, pt.X1.X - 5 - (pt.rotation * 10), pt.X1.Y - 5 + (pt.rotation * 10), pt.font.GetHeight() * 3 / 2, pt.font.Size * Len(pt.text) + 10)
            Else
                g.DrawRectangle(penSel, pt.X1.X - 5 - (pt.rotation * 10), pt.X1.Y - 5 + (pt.rotation * 10), MeasureDisplayStringWidth(pt.text, pt.font), pt.font.GetHeight() * 3 / 2)
            End If

            ' Labels get only the popup handle; the Return skips the rotate buttons.
            DrawMenuObject(pt, True)
            Return
        End If

        ' The four branches pick the upper corner from whichever of X1 and X2 lies higher and
        ' further left.
        If pt.X2.Y > pt.X1.Y Then
            If pt.X2.X > pt.X1.X Then
                g.DrawRectangle(penSel, pt.X1.X - 5 - (pt.rotation * 10), pt.X1.Y - 5 + (pt.rotation * 10), pt.X2.X - (pt.X1.X - (pt.rotation * 10)) + 10, pt.X2.Y - pt.X1.Y + 10)
            Else
                g.DrawRectangle(penSel, pt.X2.X - 5 - (pt.rotation * 10), pt.X1.Y - 5 + (pt.rotation * 10), pt.X2.X - (pt.X1.X - (pt.rotation * 10)) + 10, pt.X2.Y - pt.X1.Y + 10)
            End If
        Else
            If pt.X2.X > pt.X1.X Then
                g.DrawRectangle(penSel, pt.X1.X - 5 - (pt.rotation * 10), pt.X2.Y - 5 + (pt.rotation * 10), pt.X2.X - (pt.X1.X - (pt.rotation * 10)) + 10, pt.X1.Y - pt.X2.Y + 10)
            Else
                g.DrawRectangle(penSel, pt.X2.X - 5 - (pt.rotation * 10), pt.X2.Y - 5 + (pt.rotation * 10), pt.X2.X - (pt.X1.X - (pt.rotation * 10)) + 10, pt.X1.Y - pt.X2.Y + 10)
            End If
        End If

        ' Called for every selected record, but DrawMenuObject draws only when exactly one is
        ' selected.
        DrawMenuObject(pt)
        ' Same exclusion as the rotate hit areas in MouseDown, which also leave out labels.
        If Not pt.draw = Tipo_Object.bullone And Not pt.draw = Tipo_Object.ellipse Then
            DrawRotateObjectLeft(pt)
            DrawRotateObjectRight(pt)
        End If
    End Sub

    ''' <summary>
    ''' Draws the 10-pixel handles that MouseMove hit-tests. The square at (X2.X, X1.Y) opens the
    ''' popup, and unless IsText the filled squares at the middle of each side start a resize. For
    ''' X1 (100,100), X2 (200,150) and rotation 0, they are at (150,95), (150,145), (95,125) and
    ''' (195,125).
    ''' </summary>
    Private Sub DrawMenuObject(ByRef pt As ptObject, Optional IsText As Boolean = False)

        ' With several records selected no handles are drawn, matching MouseMove, which looks for
        ' handles only on a single selection.
        If lstSelDrawObject.Count = 1 Then
            penSelMenu.DashStyle = Drawing2D.DashStyle.Solid
            g.DrawRectangle(penSelMenu, pt.X2.X - 5, pt.X1.Y - 5 + (pt.rotation * 10), 10, 10)

            If Not IsText Then
                Dim brush As New SolidBrush(source._appSettings.ApplicationBackColor)
                g.DrawRectangle(penSelMenu, pt.X1.X + ((pt.X2.X - (pt.X1.X + (pt.rotation * 10))) / 2), pt.X1.Y - 5 + (pt.rotation * 10), 10, 10)
                g.FillRectangle(brush, pt.X1.X + ((pt.X2.X - (pt.X1.X + (pt.rotation * 10))) / 2), pt.X1.Y - 5 + (pt.rotation * 10), 10, 10)

                g.DrawRectangle(penSelMenu, pt.X1.X + ((pt.X2.X - (pt.X1.X + (pt.rotation * 10))) / 2), pt.X2.Y - 5 + (pt.rotation * 10), 10, 10)
                g.FillRectangle(brush, pt.X1.X + ((pt.X2.X - (pt.X1.X + (pt.rotation * 10))) / 2), pt.X2.Y - 5 + (pt.rotation * 10), 10, 10)

                g.DrawRectangle(penSelMenu, pt.X1.X - 5 - (pt.rotation * 10), CInt(pt.X1.Y + ((pt.X2.Y - pt.X1.Y) / 2)) + (pt.rotation * 10), 10, 10)
                g.FillRectangle(brush, pt.X1.X - 5 - (pt.rotation * 10), CInt(pt.X1.Y + ((pt.X2.Y - pt.X1.Y) / 2)) + (pt.rotation * 10), 10, 10)

                g.DrawRectangle(penSelMenu, pt.X2.X - 5, CInt(pt.X1.Y + ((pt.X2.Y - pt.X1.Y) / 2)) + (pt.rotation * 10), 10, 10)
                g.FillRectangle(brush, pt.X2.X - 5, CInt(pt.X1.Y + ((pt.X2.Y - pt.X1.Y) / 2)) + (pt.rotation * 10), 10, 10)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds a 25×21 bitmap from cursorTurnRight on every call and draws it at the lower-right
    ''' corner, where MouseDown's second hit area lowers the rotation by 5 degrees.
    ''' </summary>
    Private Sub DrawRotateObjectLeft(ByRef pt As ptObject, Optional IsText As Boolean = False)

        If lstSelDrawObject.Count = 1 Then

            ' A new 32-bit ARGB bitmap starts fully transparent, so pixels not listed in the table
            ' stay see-through.
            Dim bitmap As New Bitmap(25, 21)
            Dim values() As String
            Dim valuesT(5) As String

            ' Splitting on ";" leaves an empty last element after the trailing ";", which the loop
            ' bound stops short of.
            values = cursorTurnRight.Split(CChar(";"))
            For i = 0 To values.Length - 2
                valuesT = values(i).Split(CChar(","))
                ' A pixel is set only when none of its three channel values is 255; any record
                ' with a 255 channel is left transparent.
                If Not CInt(valuesT(2)) = 255 And Not CInt(valuesT(3)) = 255 And Not CInt(valuesT(4)) = 255 Then
                    bitmap.SetPixel(CInt(valuesT(0)), CInt(valuesT(1)), Color.FromArgb(CInt(valuesT(2)), CInt(valuesT(3)), CInt(valuesT(4))))
                End If
            Next
            ' Shifted 5 pixels up and left of X2, and down by rotation × 10 like the other
            ' handles.
            g.DrawImage(bitmap, pt.X2.X - 5, pt.X2.Y - 5 + (pt.rotation * 10))

        End If

    End Sub

    ''' <summary>
    ''' Same pixel building from cursorTurnLeft, drawn at the upper-left corner, where MouseDown's
    ''' first hit area raises the rotation by 5 degrees.
    ''' </summary>
    Private Sub DrawRotateObjectRight(ByRef pt As ptObject, Optional IsText As Boolean = False)

        If lstSelDrawObject.Count = 1 Then

            Dim bitmap As New Bitmap(25, 21)
            Dim values() As String
            Dim valuesT(5) As String

            ' The ";" records are read exactly as in DrawRotateObjectLeft.
            values = cursorTurnLeft.Split(CChar(";"))
            For i = 0 To values.Length - 2
                valuesT = values(i).Split(CChar(","))
                If Not CInt(valuesT(2)) = 255 And Not CInt(valuesT(3)) = 255 And Not CInt(valuesT(4)) = 255 Then
                    bitmap.SetPixel(CInt(valuesT(0)), CInt(valuesT(1)), Color.FromArgb(CInt(valuesT(2)), CInt(valuesT(3)), CInt(valuesT(4))))
                End If
            Next

            ' Placed with the same rotation × 10 offsets as the selection box.
            g.DrawImage(bitmap, pt.X1.X - 5 - (pt.rotation * 10), pt.X1.Y - 5 + (pt.rotation * 10))

        End If

    End Sub

    ''' <summary>
    ''' Counts committed records only; previews, the selection list and deleted records are not
    ''' included.
    ''' </summary>
    Public Function getObjCount() As Integer
        Return lstDrawObject.Count
    End Function

    ''' <summary>
    ''' Draws the polyline through the stored points in order, then fills the polygon they enclose
    ''' with a texture when brushBitmap names an image file, or else with a gradient from the first
    ''' point to the last.
    ''' </summary>
    Private Sub DrawCurve(ByVal pt As ptObject)
        ' A statement that fails is skipped and drawing carries on with the next statement.
        On Error Resume Next
        Dim myBrush As SolidBrush = New SolidBrush(pt.ForeColor)
        Dim myPen As Pen = New Pen(myBrush, pt.penSize)
        ' The four style constants map to dash styles, and any other value keeps the pen's default
        ' solid style; every Draw helper below repeats this mapping.
        Select Case pt.penStyle
            Case Principal.SOLID_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.Solid
            Case Principal.DASH_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.Dash
            Case Principal.DOT_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.Dot
            Case Principal.DASDOT_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.DashDot
        End Select

        ' The ArrayList is copied into typed PointF lists because DrawLines and FillPolygon take
        ' PointF arrays.
        Dim points As New List(Of PointF)
        If pt.lstPtCurve.Count > 0 Then
            For Each pf As PointF In pt.lstPtCurve
                points.Add(pf)
            Next
            g.DrawLines(myPen, points.ToArray)
            Dim myArray(points.Count() - 1) As PointF
            For i = 0 To points.Count() - 1
                myArray(i) = points(i)
            Next

            ' The texture image is read from its file path again on every Draw.
            If Not pt.brushBitmap = Nothing Then
                Dim bm = New Bitmap(pt.brushBitmap)
                Dim brushBitmap = New TextureBrush(bm)
                g.FillPolygon(brushBitmap, myArray)
            Else
                ' The gradient runs from the first clicked point towards the last.
                Dim myLGB As New LinearGradientBrush(myArray(0), myArray(points.Count() - 1), pt.FillColor, pt.FillColor2)
                g.FillPolygon(myLGB, myArray)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Outline on the X1–X2 box and a fill one pixel in from the top and left that ends at the same
    ''' right and bottom edges. For X1 (10,10) and X2 (110,60), the outline is at (10,10), 100 by
    ''' 50, and the fill at (11,11), 99 by 49.
    ''' </summary>
    Private Sub DrawEllipse(ByVal pt As ptObject)

        Dim myBrush As SolidBrush = New SolidBrush(pt.ForeColor)
        Dim myPen As Pen = New Pen(myBrush, pt.penSize)
        ' The gradient runs along the diagonal from X1 to X2.
        Dim myLGB As LinearGradientBrush = New LinearGradientBrush(pt.X1, pt.X2, pt.FillColor, pt.FillColor2)
        Select Case pt.penStyle
            Case Principal.SOLID_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.Solid
            Case Principal.DASH_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.Dash
            Case Principal.DOT_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.Dot
            Case Principal.DASDOT_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.DashDot
        End Select
        ' The sizes are X2 minus X1, so they are positive only when X2 lies right of and below X1.
        g.DrawEllipse(myPen, New Rectangle(pt.X1, New Size(pt.X2.X - pt.X1.X, pt.X2.Y - pt.X1.Y)))
        If Not pt.brushBitmap = Nothing Then
            Dim bm = New Bitmap(pt.brushBitmap)
            Dim myBrushT = New TextureBrush(bm)
            g.FillEllipse(myBrushT, pt.X1.X + 1, pt.X1.Y + 1, pt.X2.X - pt.X1.X - 1, pt.X2.Y - pt.X1.Y - 1)
        Else
            g.FillEllipse(myLGB, pt.X1.X + 1, pt.X1.Y + 1, pt.X2.X - pt.X1.X - 1, pt.X2.Y - pt.X1.Y - 1)
        End If
    End Sub

    ''' <summary>
    ''' Same layout as DrawEllipse: outline on the X1–X2 box, then a texture or diagonal gradient
    ''' fill inset one pixel at the top and left.
    ''' </summary>
    Private Sub DrawRectangle(ByVal pt As ptObject)
        Dim myBrush As SolidBrush = New SolidBrush(pt.ForeColor)
        Dim myPen As Pen = New Pen(myBrush, pt.penSize)
        Dim myLGB As LinearGradientBrush = New LinearGradientBrush(pt.X1, pt.X2, pt.FillColor, pt.FillColor2)
        Select Case pt.penStyle
            Case Principal.SOLID_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.Solid
            Case Principal.DASH_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.Dash
            Case Principal.DOT_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.Dot
            Case Principal.DASDOT_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.DashDot
        End Select

        g.DrawRectangle(myPen, New Rectangle(pt.X1, New Size(pt.X2.X - pt.X1.X, pt.X2.Y - pt.X1.Y)))
        If Not pt.brushBitmap = Nothing Then
            Dim bm = New Bitmap(pt.brushBitmap)
            Dim myBrushT = New TextureBrush(bm)
            g.FillRectangle(myBrushT, pt.X1.X + 1, pt.X1.Y + 1, pt.X2.X - pt.X1.X - 1, pt.X2.Y - pt.X1.Y - 1)
        Else
            g.FillRectangle(myLGB, pt.X1.X + 1, pt.X1.Y + 1, pt.X2.X - pt.X1.X - 1, pt.X2.Y - pt.X1.Y - 1)
        End If
    End Sub

    ''' <summary>
    ''' A missing texture path goes straight to the plain version; DrawBulloneWithTexture also falls
    ''' back to it for an empty path.
    ''' </summary>
    Private Sub DrawBullone(ByVal pt As ptObject)
        If pt.brushBitmap Is Nothing Then
            DrawBulloneWithoutTexture(pt)
        Else
            DrawBulloneWithTexture(pt)
        End If
    End Sub

    ''' <summary>
    ''' Builds a hexagon from the two vertical sides and four slanted edges to apex points half the
    ''' box height above the top and below the bottom, plus a centre circle one third of the width
    ''' across. The shape is filled with the texture, then the circle alone is filled again with the
    ''' gradient.
    ''' </summary>
    Private Sub DrawBulloneWithTexture(ByVal pt As ptObject)

        Dim myBrush As SolidBrush = New SolidBrush(pt.ForeColor)
        Dim myPen As Pen = New Pen(myBrush, pt.penSize)
        Dim myLGB As LinearGradientBrush = New LinearGradientBrush(pt.X1, pt.X2, pt.FillColor, pt.FillColor2)

        ' An empty path is treated like a missing one.
        If pt.brushBitmap = "" Then
            DrawBulloneWithoutTexture(pt)
        Else
            Dim bm = New Bitmap(pt.brushBitmap)
            Dim myBrushT = New TextureBrush(bm)

            Select Case pt.penStyle
                Case Principal.SOLID_STYLE
                    myPen.DashStyle = Drawing2D.DashStyle.Solid
                Case Principal.DASH_STYLE
                    myPen.DashStyle = Drawing2D.DashStyle.Dash
                Case Principal.DOT_STYLE
                    myPen.DashStyle = Drawing2D.DashStyle.Dot
                Case Principal.DASDOT_STYLE
                    myPen.DashStyle = Drawing2D.DashStyle.DashDot
            End Select

            ' Integer assignment rounds: a width of 50 gives 50 / 3 ≈ 16.67, so a diameter of 17.
            ' For X1 (0,100) and X2 (60,160), the circle is 20 across at (20,120), and the apexes
            ' are (30,70) and (30,190).
            Dim diameterCircle As Integer = (pt.X2.X - pt.X1.X) / 3
            Dim myGraphicsPath = New Drawing2D.GraphicsPath
            myGraphicsPath.AddEllipse(((pt.X1.X + CInt((pt.X2.X - pt.X1.X) / 2)) - CInt(diameterCircle / 2)), ((pt.X1.Y + CInt((pt.X2.Y - pt.X1.Y) / 2)) - CInt(diameterCircle / 2)), diameterCircle, diameterCircle)
            ' No StartFigure between the lines, so they join into one figure that FillPath can
            ' fill as an area.
            myGraphicsPath.StartFigure()
            myGraphicsPath.AddLine(pt.X1.X, pt.X1.Y, pt.X1.X, pt.X2.Y)
            myGraphicsPath.AddLine(pt.X2.X, pt.X1.Y, pt.X2.X, pt.X2.Y)
            myGraphicsPath.AddLine(pt.X1.X, pt.X1.Y, pt.X1.X + CInt((pt.X2.X - pt.X1.X) / 2), pt.X1.Y - CInt((pt.X2.Y - pt.X1.Y) / 2))
            myGraphicsPath.AddLine(pt.X1.X + CInt((pt.X2.X - pt.X1.X) / 2), pt.X1.Y - CInt((pt.X2.Y - pt.X1.Y) / 2), pt.X2.X, pt.X1.Y)
            myGraphicsPath.AddLine(pt.X1.X, pt.X2.Y, pt.X1.X + CInt((pt.X2.X - pt.X1.X) / 2), pt.X2.Y + CInt((pt.X2.Y - pt.X1.Y) / 2))
            myGraphicsPath.AddLine(pt.X1.X + CInt((pt.X2.X - pt.X1.X) / 2), pt.X2.Y + CInt((pt.X2.Y - pt.X1.Y) / 2), pt.X2.X, pt.X2.Y)
            ' The outline is drawn before the fill, so the texture covers the inner half of the
            ' pen stroke.
            g.DrawPath(myPen, myGraphicsPath)
            g.FillPath(myBrushT, myGraphicsPath)
            ' The path is emptied and rebuilt with just the circle, so the gradient lands only on
            ' the circle, over the texture.
            myGraphicsPath.Reset()
            myGraphicsPath.AddEllipse(((pt.X1.X + CInt((pt.X2.X - pt.X1.X) / 2)) - CInt(diameterCircle / 2)), ((pt.X1.Y + CInt((pt.X2.Y - pt.X1.Y) / 2)) - CInt(diameterCircle / 2)), diameterCircle, diameterCircle)
            g.DrawPath(myPen, myGraphicsPath)
            g.FillPath(myLGB, myGraphicsPath)
        End If
    End Sub

    ''' <summary>
    ''' Same outline as the textured variant, but only the circle receives the gradient fill.
    ''' </summary>
    Private Sub DrawBulloneWithoutTexture(ByVal pt As ptObject)
        Dim myBrush As SolidBrush = New SolidBrush(pt.ForeColor)
        Dim myPen As Pen = New Pen(myBrush, pt.penSize)
        Dim myLGB As LinearGradientBrush = New LinearGradientBrush(pt.X1, pt.X2, pt.FillColor, pt.FillColor2)
        Select Case pt.penStyle
            Case Principal.SOLID_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.Solid
            Case Principal.DASH_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.Dash
            Case Principal.DOT_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.Dot
            Case Principal.DASDOT_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.DashDot
        End Select

        Dim diameterCircle As Integer = (pt.X2.X - pt.X1.X) / 3
        Dim myGraphicsPath = New Drawing2D.GraphicsPath
        myGraphicsPath.AddEllipse(((pt.X1.X + CInt((pt.X2.X - pt.X1.X) / 2)) - CInt(diameterCircle / 2)), ((pt.X1.Y + CInt((pt.X2.Y - pt.X1.Y) / 2)) - CInt(diameterCircle / 2)), diameterCircle, diameterCircle) 'Il cerchio intermedio
        ' Each line is started as its own open figure, and a single line encloses no area, so
        ' FillPath fills only the circle.
        myGraphicsPath.StartFigure()
        myGraphicsPath.AddLine(pt.X1.X, pt.X1.Y, pt.X1.X, pt.X2.Y) ' Linea sx
        myGraphicsPath.StartFigure()
        myGraphicsPath.AddLine(pt.X2.X, pt.X1.Y, pt.X2.X, pt.X2.Y) 'Linea dx
        myGraphicsPath.StartFigure()
        myGraphicsPath.AddLine(pt.X1.X, pt.X1.Y, pt.X1.X + CInt((pt.X2.X - pt.X1.X) / 2), pt.X1.Y - CInt((pt.X2.Y - pt.X1.Y) / 2)) 'Linea sx alto
        myGraphicsPath.StartFigure()
        myGraphicsPath.AddLine(pt.X1.X + CInt((pt.X2.X - pt.X1.X) / 2), pt.X1.Y - CInt((pt.X2.Y - pt.X1.Y) / 2), pt.X2.X, pt.X1.Y) 'Linea dx alto
        myGraphicsPath.StartFigure()
        myGraphicsPath.AddLine(pt.X1.X, pt.X2.Y, pt.X1.X + CInt((pt.X2.X - pt.X1.X) / 2), pt.X2.Y + CInt((pt.X2.Y - pt.X1.Y) / 2)) ' Linea sx basso
        myGraphicsPath.StartFigure()
        myGraphicsPath.AddLine(pt.X1.X + CInt((pt.X2.X - pt.X1.X) / 2), pt.X2.Y + CInt((pt.X2.Y - pt.X1.Y) / 2), pt.X2.X, pt.X2.Y) ' Linea dx basso
        g.DrawPath(myPen, myGraphicsPath)
        ' The fill comes after the outline, so the gradient covers the inner half of the circle's
        ' stroke.
        g.FillPath(myLGB, myGraphicsPath)
        ' After this record, g is back to the plain view transform.
        g.Transform = gmatrix
    End Sub

    ''' <summary>
    ''' Text starts at X1 and is painted with the texture or with a gradient between X1 and X2.
    ''' Vertical direction uses a vertical StringFormat.
    ''' </summary>
    Private Sub DrawLabel(ByVal pt As ptObject)
        If Not pt.brushBitmap = Nothing Then
            Dim bm = New Bitmap(pt.brushBitmap)
            Dim myBrushT = New TextureBrush(bm)
            ' The direction is compared with the exact string "Vertical"; any other value draws
            ' horizontally.
            If pt.directionText = "Vertical" Then
                Dim v = New StringFormat(StringFormatFlags.DirectionVertical)
                g.DrawString(pt.text, pt.font, myBrushT, pt.X1.X, pt.X1.Y, v)
            Else
                g.DrawString(pt.text, pt.font, myBrushT, pt.X1.X, pt.X1.Y)
            End If
        Else
            Dim myLGB As LinearGradientBrush = New LinearGradientBrush(pt.X1, pt.X2, pt.FillColor, pt.FillColor2)
            If pt.directionText = "Vertical" Then
                Dim v = New StringFormat(StringFormatFlags.DirectionVertical)
                g.DrawString(pt.text, pt.font, myLGB, pt.X1.X, pt.X1.Y, v)
            Else
                g.DrawString(pt.text, pt.font, myLGB, pt.X1.X, pt.X1.Y)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Straight segment from X1 to X2 with the record's colour, width and dash style.
    ''' </summary>
    Private Sub DrawLine(ByVal pt As ptObject)
        Dim myBrush As SolidBrush = New SolidBrush(pt.ForeColor)
        Dim myPen As Pen = New Pen(myBrush, pt.penSize)
        Select Case pt.penStyle
            Case Principal.SOLID_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.Solid
            Case Principal.DASH_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.Dash
            Case Principal.DOT_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.Dot
            Case Principal.DASDOT_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.DashDot
        End Select
        g.DrawLine(myPen, pt.X1, pt.X2)
    End Sub

    ''' <summary>
    ''' The pen is built only to pass its dash style; Arrow draws from the record, the Graphics and
    ''' that style. True calls ArrowEnd and False calls ArrowStartEnd.
    ''' </summary>
    Private Sub DrawArrow(ByVal pt As ptObject, ByVal arrowStart As Boolean)
        Dim myBrush As SolidBrush = New SolidBrush(pt.ForeColor)
        Dim myPen As Pen = New Pen(myBrush, pt.penSize)
        Select Case pt.penStyle
            Case Principal.SOLID_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.Solid
            Case Principal.DASH_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.Dash
            Case Principal.DOT_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.Dot
            Case Principal.DASDOT_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.DashDot
        End Select

        ' Draw passes True for ArrowStart records and False for ArrowEnd records.
        If arrowStart Then
            drawLineArrow.ArrowEnd(g, pt, myPen.DashStyle)
        Else
            drawLineArrow.ArrowStartEnd(g, pt, myPen.DashStyle)
        End If

    End Sub


    ''' <summary>
    ''' Front face on the X1–X2 box, back face shifted dCube pixels right and up, and four edges
    ''' joining the corners; only the front face is filled.
    ''' </summary>
    Private Sub DrawCubo(ByVal pt As ptObject)
        Dim myBrush As SolidBrush = New SolidBrush(pt.ForeColor)
        Dim myPen As Pen = New Pen(myBrush, pt.penSize)
        Dim myLGB As LinearGradientBrush = New LinearGradientBrush(pt.X1, pt.X2, pt.FillColor, pt.FillColor2)
        Select Case pt.penStyle
            Case Principal.SOLID_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.Solid
            Case Principal.DASH_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.Dash
            Case Principal.DOT_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.Dot
            Case Principal.DASDOT_STYLE
                myPen.DashStyle = Drawing2D.DashStyle.DashDot
        End Select

        g.DrawRectangle(myPen, New Rectangle(pt.X1, New Size(pt.X2.X - pt.X1.X, pt.X2.Y - pt.X1.Y)))
        ' dCube cancels in the size, so the back face matches the front: with dCube 50, X1
        ' (100,200) and X2 (200,300), it is at (150,150), 100 by 100.
        g.DrawRectangle(myPen, New Rectangle(New Point(pt.X1.X + pt.dCube, pt.X1.Y - pt.dCube), New Size(pt.X2.X + pt.dCube - (pt.X1.X + pt.dCube), pt.X2.Y - pt.dCube - (pt.X1.Y - pt.dCube))))

        ' Edges join the left corners and the right corners of the two faces, each going up and to
        ' the right by dCube.
        g.DrawLine(myPen, pt.X1.X, pt.X1.Y, pt.X1.X + pt.dCube, pt.X1.Y - pt.dCube)
        g.DrawLine(myPen, pt.X1.X, pt.X2.Y, pt.X1.X + pt.dCube, pt.X2.Y - pt.dCube)

        g.DrawLine(myPen, pt.X2.X, pt.X2.Y, pt.X2.X + pt.dCube, pt.X2.Y - pt.dCube)
        g.DrawLine(myPen, pt.X2.X, pt.X1.Y, pt.X2.X + pt.dCube, pt.X1.Y - pt.dCube)


        ' Only the front rectangle is filled; the back face and sides stay outlined.
        If Not pt.brushBitmap = Nothing Then
            Dim bm = New Bitmap(pt.brushBitmap)
            Dim myBrushT = New TextureBrush(bm)

            g.FillRectangle(myBrushT, pt.X1.X + 1, pt.X1.Y + 1, pt.X2.X - pt.X1.X - 1, pt.X2.Y - pt.X1.Y - 1)
        Else
            g.FillRectangle(myLGB, pt.X1.X + 1, pt.X1.Y + 1, pt.X2.X - pt.X1.X - 1, pt.X2.Y - pt.X1.Y - 1)
        End If

    End Sub

    ''' <summary>
    ''' Fixed outline figure built from an ellipse and connected lines at set offsets from X1,
    ''' spanning about 10–50 pixels across and 1–75 down. It ignores the record's colours, pen and
    ''' X2.
    ''' </summary>
    Private Sub DrawPen(ByVal pt As ptObject)
        Dim path As New System.Drawing.Drawing2D.GraphicsPath()
        path.AddEllipse(23 + pt.X1.X, 1 + pt.X1.Y, 14, 14)
        path.AddLine(18 + pt.X1.X, 16 + pt.X1.Y, 42 + pt.X1.X, 16 + pt.X1.Y)
        path.AddLine(50 + pt.X1.X, 40 + pt.X1.Y, 44 + pt.X1.X, 42 + pt.X1.Y)
        path.AddLine(38 + pt.X1.X, 25 + pt.X1.Y, 37 + pt.X1.X, 42 + pt.X1.Y)
        path.AddLine(45 + pt.X1.X, 75 + pt.X1.Y, 37 + pt.X1.X, 75 + pt.X1.Y)
        path.AddLine(30 + pt.X1.X, 50 + pt.X1.Y, 23 + pt.X1.X, 75 + pt.X1.Y)
        path.AddLine(16 + pt.X1.X, 75 + pt.X1.Y, 23 + pt.X1.X, 42 + pt.X1.Y)
        path.AddLine(22 + pt.X1.X, 25 + pt.X1.Y, 16 + pt.X1.X, 42 + pt.X1.Y)
        path.AddLine(10 + pt.X1.X, 40 + pt.X1.Y, 18 + pt.X1.X, 16 + pt.X1.Y)

        ' Outline colour and fill are fixed, independent of the design settings.
        g.DrawPath(System.Drawing.Pens.Blue, path)
        Dim temp As Rectangle
        temp = New Rectangle(0, 0, 100, 100)
        ' The gradient rectangle sits at the bitmap origin rather than at X1, so the figure's
        ' shading depends on where it is placed.
        Dim brush As System.Drawing.Drawing2D.LinearGradientBrush = New System.Drawing.Drawing2D.LinearGradientBrush(temp, System.Drawing.Color.White, System.Drawing.Color.Red, System.Drawing.Drawing2D.LinearGradientMode.Vertical)
        g.FillPath(brush, path)
        g.Transform = gmatrix
    End Sub

    ''' <summary>
    ''' Rebuilds the whole bitmap in layers: pending deletion, committed records, previews, the
    ''' selection with its handles, the curve being drawn, a pending bucket fill, marquee, grid and
    ''' coordinate label. It then copies the result onto the panel.
    ''' </summary>
    Public Sub Draw()
        ' A statement that fails is skipped, and so is the rest of any helper that raises, since
        ' that helper's error unwinds to here; painting goes on with the next statement.
        On Error Resume Next
        ' A new Graphics on bm every time; all helpers use this one until the next Draw.
        g = Graphics.FromImage(bm)
        g.Transform = gmatrix

        g.Clear(source._designSettings.DesignBackColor)
        ' The sort is stable, so records with bringToFront False keep their order and paint first,
        ' and those set True paint later, on top.
        lstDrawObject = (From i As ptObject In lstDrawObject Select i Order By i.bringToFront).ToList
        lstSelDrawObject = (From i As ptObject In lstSelDrawObject Select i Order By i.bringToFront).ToList
        ' When nMode is Tipo_Object.deletion, every selected object moves from lstDrawObject into
        ' lstRedoDrawObject, matched by name, where Ctrl+Z can bring it back. The mode then
        ' returns to selection.
        If source.nMode = Tipo_Object.deletion Then
            source.nMode = Tipo_Object.selection
            For Each pt As ptObject In lstSelDrawObject
                For Each pto As ptObject In lstDrawObject
                    If pto.name = pt.name Then
                        lstDrawObject.Remove(pto)
                        lstRedoDrawObject.Add(pto)
                        Exit For
                    End If
                Next
            Next
            lstSelDrawObject.Clear()

        End If
        For Each pt As ptObject In lstDrawObject


            ' RotateTransform turns about the bitmap origin, not about the record: at 5 degrees, a
            ' point at (1000,0) moves to about (996,87). Images are left out because drawImageRot
            ' turns their corners itself.
            If pt.rotation <> 0 And Not pt.draw = Tipo_Object.Image Then
                g.RotateTransform(pt.rotation)
            End If

            Select Case pt.draw
                Case Tipo_Object.singleLine '1
                    DrawLine(pt)

                Case Tipo_Object.ArrowStart '2
                    DrawArrow(pt, True)

                Case Tipo_Object.ArrowEnd '3
                    DrawArrow(pt, False)
                Case Tipo_Object.Pen '4
                    DrawPen(pt)
                Case Tipo_Object.rectangle '5
                    DrawRectangle(pt)
                Case Tipo_Object.cube '6
                    DrawCubo(pt)
                Case Tipo_Object.Curve ' 8
                    DrawCurve(pt)
                Case Tipo_Object.ellipse '7
                    DrawEllipse(pt)
                Case Tipo_Object.bullone '9
                    DrawBullone(pt)
                Case Tipo_Object.Image
                    If pt.rotation = 0 Then
                        DDrawImage(pt)
                    Else
                        drawImageRot(pt)
                    End If

                Case Tipo_Object.labelText
                    DrawLabel(pt)
            End Select

            ' Puts the view transform back so the next record starts unrotated.
            If Not pt.rotation = 0 Then
                g.Transform = gmatrix
            End If

        Next

        'Draw object in temp
        For Each pt In lstTempDrawObject
            ' Entries come from an ArrayList and are typed Object, so the checks here are
            ' late-bound. Pen, Curve and label records have no case in this loop and are never
            ' previewed from it.
            If pt.rotation <> 0 And Not pt.draw = Tipo_Object.Image Then
                g.RotateTransform(CSng(pt.rotation))
            End If

            Select Case pt.draw
                Case Tipo_Object.singleLine '1
                    DrawLine(CType(pt, ptObject))
                Case Tipo_Object.ArrowStart '2
                    DrawArrow(CType(pt, ptObject), True)
                Case Tipo_Object.ArrowEnd '3
                    DrawArrow(CType(pt, ptObject), False)
                Case Tipo_Object.rectangle '5
                    DrawRectangle(CType(pt, ptObject))
                Case Tipo_Object.cube '6
                    DrawCubo(CType(pt, ptObject))
                Case Tipo_Object.ellipse '7
                    DrawEllipse(CType(pt, ptObject))
                Case Tipo_Object.bullone '9
                    DrawBullone(CType(pt, ptObject))
                Case Tipo_Object.Image

                    If pt.rotation = 0 Then
                        DDrawImage(CType(pt, ptObject))
                    Else
                        drawImageRot(CType(pt, ptObject))
                    End If
            End Select

            If Not pt.rotation = 0 Then
                g.Transform = gmatrix
            End If
        Next

        ' Selected records are painted again on top of everything, each followed by its box and
        ' handles; while a resize is running, the record is only here and in the temp list.
        For Each pt As ptObject In lstSelDrawObject
            ' rotate image ha già il rotation transform
            If pt.rotation <> 0 And Not pt.draw = Tipo_Object.Image Then
                g.RotateTransform(pt.rotation)
            End If

            Select Case pt.draw
                Case Tipo_Object.singleLine '1
                    DrawLine(pt)
                Case Tipo_Object.ArrowStart '2
                    DrawArrow(pt, True)
                Case Tipo_Object.ArrowEnd '3
                    DrawArrow(pt, False)
                Case Tipo_Object.Pen '4
                    DrawPen(pt)
                Case Tipo_Object.rectangle '5
                    DrawRectangle(pt)
                Case Tipo_Object.cube '6
                    DrawCubo(pt)
                Case Tipo_Object.Curve '8
                    DrawCurve(pt)
                    ' Refreshes the curve's bounding box in X1 and X2 just before DrawCursor boxes
                    ' it.
                    calcolaMinMaxCurve(pt)
                Case Tipo_Object.ellipse '7
                    DrawEllipse(pt)
                Case Tipo_Object.bullone '9
                    DrawBullone(pt)
                Case Tipo_Object.Image
                    If pt.rotation = 0 Then
                        DDrawImage(pt)
                    Else
                        drawImageRot(pt)
                    End If
                Case Tipo_Object.labelText
                    DrawLabel(pt)
            End Select

            If Not pt.rotation = 0 Then
                g.Transform = gmatrix
            End If
            ' Drawn after the transform is restored, so the box and handles are never rotated.
            DrawCursor(g, pt)
        Next

        ' Curve Cursor wait dblclick
        If lstCurveDrawObject.Count <> 0 Then
            ' The preview outline uses the design fore colour, at width 1.
            Dim myPen As Pen = New Pen(source._designSettings.DesignForeColor)
            myPen.MiterLimit = 0

            Dim points As New List(Of PointF)
            ' Check duplicate 
            For Each pt In lstCurveDrawObject
                ' An exact repeat of an earlier point is dropped, keeping the first-seen order:
                ' clicks at (10,10), (50,10), (50,10) and (50,60) leave three points.
                Dim bPt As Boolean = False
                For Each pts As PointF In points
                    If pts.X = pt.X And pts.Y = pt.Y Then
                        bPt = True
                    End If
                Next
                If Not bPt Then
                    points.Add(pt)
                End If
            Next

            ' DrawLines needs at least two points; the preview is then filled with the current
            ' design texture or gradient, as the finished curve will be.
            If points.Count > 1 Then
                g.DrawLines(myPen, points.ToArray)
                Dim myArray(points.Count() - 1) As PointF
                For i = 0 To points.Count() - 1
                    myArray(i) = points(i)
                Next

                ' A new curve gets its texture or gradient settings from the design settings, not
                ' from any record.
                If Not source._designSettings.DesignBitmap = Nothing Then
                    Dim bm = New Bitmap(source._designSettings.DesignBitmap)
                    Dim brushBitmap = New TextureBrush(bm)
                    g.FillPolygon(brushBitmap, myArray)
                Else
                    Dim myLGB As New LinearGradientBrush(myArray(0), myArray(points.Count() - 1), source._designSettings.DesignFillColor, source._designSettings.DesignFillColor2)
                    g.FillPolygon(myLGB, myArray)
                End If
            End If
            points = Nothing
            myPen = Nothing
        End If

        ' Previews last exactly one Draw; MouseMove queues them again on each move.
        lstTempDrawObject.Clear()
        ' ptFill equal to Nothing means the empty point (0,0), which marks no pending fill, so a
        ' click exactly at the bitmap origin never fills.
        If source.nMode = Tipo_Object.paintBucket And Not ptFill = Nothing Then
            Dim ptFillR As ptObject = GetObjPointToFill(ptFill)
            Dim myLGB = New LinearGradientBrush(ptFillR.X1, ptFillR.X2, source._designSettings.DesignFillColor, source._designSettings.DesignFillColor2)
            ' The fill is painted at once for this frame, and the record's fill settings are
            ' replaced so later Draws keep it. Lines, labels, bolts and images take the new
            ' settings but are not painted here.
            If Not ptFillR.name = Nothing Then
                Select Case ptFillR.draw
                    Case Tipo_Object.rectangle
                        g.FillRectangle(myLGB, ptFillR.X1.X + 1, ptFillR.X1.Y + 1, ptFillR.X2.X - ptFillR.X1.X - 1, ptFillR.X2.Y - ptFillR.X1.Y - 1)
                    Case Tipo_Object.cube
                        g.FillRectangle(myLGB, ptFillR.X1.X + 1, ptFillR.X1.Y + 1, ptFillR.X2.X - ptFillR.X1.X - 1, ptFillR.X2.Y - ptFillR.X1.Y - 1)
                        g.FillRectangle(myLGB, New Rectangle(New Point(ptFillR.X1.X + ptFillR.dCube + 1, ptFillR.X1.Y - (ptFillR.dCube - 1)), New Size(ptFillR.X2.X + ptFillR.dCube + 1 - (ptFillR.X1.X + ptFillR.dCube + 1), ptFillR.X2.Y - (ptFillR.dCube - 1) - (ptFillR.X1.Y - (ptFillR.dCube - 1)))))
                    Case Tipo_Object.ellipse
                        g.FillEllipse(myLGB, ptFillR.X1.X + 1, ptFillR.X1.Y + 1, ptFillR.X2.X - ptFillR.X1.X - 1, ptFillR.X2.Y - ptFillR.X1.Y - 1)
                    Case Tipo_Object.Curve
                        Dim myArray(ptFillR.lstPtCurve.Count - 1) As PointF
                        For i = 0 To ptFillR.lstPtCurve.Count - 1
                            myArray(i) = ptFillR.lstPtCurve(i)
                        Next
                        g.FillPolygon(myLGB, myArray)
                End Select

                ' Remove then Add moves the record to the end of lstDrawObject.
                lstDrawObject.Remove(ptFillR)

                ptFillR.FillColor = source._designSettings.DesignFillColor
                ptFillR.FillColor2 = source._designSettings.DesignFillColor2
                ptFillR.brushBitmap = source._designSettings.DesignBitmap

                lstDrawObject.Add(ptFillR)
            End If


            ' One fill per click.
            ptFill = Nothing
        End If

        ' The marquee shows only during a drag in selection mode that started on empty canvas.
        If (source.nMode = Tipo_Object.selection) And bMouseDown And Not ptSelAll = Nothing Then
            DrawCursorAll(g)
        End If

        ' The grid is laid over the shapes, never under them.
        If source.bGrid = True Then
            DrawGrid(g)
        End If

        ' The coordinate label follows the cursor only while the button is held.
        If bMouseDown Then
            drawPosition()
        End If

        ' CreateGraphics paints straight onto the panel. AutoScrollPosition is negative when
        ' scrolled: scrolled 300 pixels right, the bitmap goes to x = -300, so bitmap pixel 400
        ' shows at panel x 100. The handlers undo this by adding HscrollX.
        Dim gs = source.Design.CreateGraphics()
        gs.DrawImage(bm, New Point(source.Design.AutoScrollPosition.X, source.Design.AutoScrollPosition.Y))

    End Sub

    ''' <summary>
    ''' Bitmap coordinates of the cursor, updated on every MouseMove and shown by drawPosition.
    ''' </summary>
    Public CurrentMouseX As Integer
    Public CurrentMouseY As Integer
    ''' <summary>
    ''' Draws a 50×20 box 20 pixels below the cursor, filled with the design fore colour, with the
    ''' coordinates written in the back colour.
    ''' </summary>
    Private Sub drawPosition()
        Dim penInfo As New Pen(Principal._designSettings.DesignForeColor)
        Dim brushInfo As New SolidBrush(Principal._designSettings.DesignForeColor)
        Dim penBack As New SolidBrush(source._designSettings.DesignBackColor)

        Dim fontP = New Font("Arial", 8)

        ' The box sits one pixel left of the cursor and 20 below it: cursor (120,45) gives a box
        ' at (119,65).
        g.DrawRectangle(penInfo, Me.CurrentMouseX - 1, Me.CurrentMouseY + 20, 50, 20)
        g.FillRectangle(brushInfo, New Rectangle(Me.CurrentMouseX, Me.CurrentMouseY + 21, 49, 19))
        ' Str puts a leading space before a non-negative number, so the cursor at (120,45) reads "
        ' 120,45".
        g.DrawString(Str(Me.CurrentMouseX) & "," & Me.CurrentMouseY, fontP, penBack, New PointF(Me.CurrentMouseX, Me.CurrentMouseY + 23))

    End Sub

    ''' <summary>
    ''' Stretches the adjusted image to fill the X1–X2 box, so a 200×100 image in a box 400 wide is
    ''' drawn twice as wide.
    ''' </summary>
    Private Sub DDrawImage(ByRef pt As ptObject)
        ' The adjusted copy is drawn and then released; pt.bitmap stays the original.
        Dim adjusted As Bitmap = AdjustImage(pt.bitmap, pt.brightness, pt.contrast, pt.gamma)
        g.DrawImage(adjusted, pt.X1.X, pt.X1.Y, pt.X2.X - pt.X1.X, pt.X2.Y - pt.X1.Y)
        adjusted.Dispose()
    End Sub

    ''' <summary>
    ''' Returns a new bitmap the caller owns. Each colour channel is multiplied by contrast and then
    ''' has brightness − 1 added, on a 0–1 scale, with gamma set on the same attributes. With
    ''' contrast 1.0 and brightness 1.2, a channel value of 100 becomes 100/255 + 0.2 ≈ 0.592, about
    ''' 151.
    ''' </summary>
    Function AdjustImage(ByVal original As Bitmap, Optional ByVal brightness As Double = 1.0, Optional ByVal contrast As Double = 1.0, Optional ByVal gamma As Double = 1.0) As Bitmap
        ' Make an empty bitmap the same size as original.
        Dim new_bm As New Bitmap(original.Width, original.Height)

        ' At the default brightness of 1.0 the offset is zero; the 1.2 that new images receive
        ' adds 0.2 to every channel.
        Dim X As Double = brightness - 1
        ' The diagonal scales red, green and blue about zero rather than about mid-grey, and alpha
        ' is left unchanged.
        Dim color_matrix As New Imaging.ColorMatrix(New Single()() {
            New Single() {
                contrast, 0, 0, 0, 0},
            New Single() {
                0, contrast, 0, 0, 0},
            New Single() {
                0, 0, contrast, 0, 0},
            New Single() {
                0, 0, 0, 1, 0},
            New Single() {
                X, X, X, 0, 1}
            })

        ' Make the ImageAttributes object and set the gamma.
        Dim attributes As New System.Drawing.Imaging.ImageAttributes
        attributes.ClearColorMatrix()
        attributes.SetColorMatrix(color_matrix,
        System.Drawing.Imaging.ColorMatrixFlag.[Default],
        System.Drawing.Imaging.ColorAdjustType.Bitmap)
        attributes.SetGamma(gamma,
        System.Drawing.Imaging.ColorAdjustType.Bitmap)

        ' Draw the image onto the new bitmap using the ImageAttributes.
        Dim gr As Graphics = Graphics.FromImage(new_bm)
        ' Drawing the whole source rectangle onto a same-size target applies the colour matrix and
        ' gamma without scaling.
        gr.DrawImage(original, New Rectangle(Point.Empty,
        new_bm.Size), 0, 0, original.Width, original.Height,
        GraphicsUnit.Pixel, attributes)
        gr.Dispose()

        ' Return the result.
        Return new_bm
    End Function

    ''' <summary>
    ''' Only sets the mode; Update does the clearing and then sets the mode to NONE.
    ''' </summary>
    Public Sub Clear()
        source.nMode = Tipo_Object.Clear
        Update()
    End Sub

    ''' <summary>
    ''' Releasing Control ends the Ctrl+Z state that KeyDown set.
    ''' </summary>
    Public Sub KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.ControlKey Then
            ctrlKey = False
        End If
    End Sub

    Public Sub ZoomP()
        ' Each press scales the current view by 1%, compounding: ten presses give 1.01^10 ≈
        ' 1.105. ZoomM's 0.99 is not an exact inverse, so one press of each leaves 1.01 ×
        ' 0.99 = 0.9999.
        gmatrix.Scale(1.01, 1.01)
        Draw()

    End Sub
    ''' <summary>
    ''' Scale prepends to the view matrix, so zooming is about the bitmap origin and the top-left
    ''' corner stays put.
    ''' </summary>
    Public Sub ZoomM()
        gmatrix.Scale(0.99, 0.99)
        Draw()

    End Sub

    ''' <summary>
    ''' Keyboard commands for the canvas. Ctrl+Z restores one deleted record. E, K and Space rotate
    ''' or reset the view, plus and minus zoom, Delete marks the selection for removal and Escape
    ''' deselects.
    ''' </summary>
    Public Sub KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Select Case e.KeyCode
            Case Keys.Z
                If ctrlKey Then
                    ' The deleted record with the highest orderDesign comes back first, which is
                    ' the one created last, not the one deleted last. With orderDesign 3 and 7 in
                    ' the list, 7 returns first. Exit For keeps it to one per press.
                    lstRedoDrawObject = (From i As ptObject In lstRedoDrawObject Select i Order By i.orderDesign Descending).ToList
                    For Each pt As ptObject In lstRedoDrawObject
                        lstDrawObject.Add(pt)
                        lstRedoDrawObject.Remove(pt)
                        Draw()
                        Exit For
                    Next
                End If
            ' E and K turn the view 10 degrees about the centre of the form's client area; they do
            ' not redraw, so the change shows at the next Draw.
            Case Keys.E
                gmatrix.RotateAt(-10, New Point((source.ClientSize.Width / 2), (source.ClientSize.Height / 2)))
            Case Keys.K
                gmatrix.RotateAt(10, New Point((source.ClientSize.Width / 2), (source.ClientSize.Height / 2)))
            Case Keys.Add
                ZoomP()
            Case Keys.Subtract
                ZoomM()
            ' Reset clears both the zoom and the rotation of the view.
            Case Keys.Space
                gmatrix.Reset()
            Case Keys.Delete
                ' The records are removed by the next Draw.
                source.nMode = Tipo_Object.deletion
            Case Keys.ControlKey
                ctrlKey = True
            Case Keys.Escape
                deselectAll()
        End Select
    End Sub

    ''' <summary>
    ''' The left button closes any open popup, then selects, rotates or starts a marquee in
    ''' selection mode, or seeds a new record in the drawing modes. Any other button calls
    ''' FinalizeCurveDraw.
    ''' </summary>
    Public Sub MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

        If e.Button = MouseButtons.Left Then ' solo tasto sinistro
            ' Closing the popup returns the edited record, which becomes the whole selection; a
            ' returned record without a name leaves the selection untouched.
            If poMenu.isVisible Then

                Dim ptCopy As ptObject = poMenu.DestroyPopupMenu
                If ptCopy.name IsNot Nothing Then
                    lstSelDrawObject.Clear()
                    ' A label's X2.X is recomputed from its text: horizontal text gets the
                    ' measured width plus 20 pixels, vertical text 1.5 line heights.
                    If ptCopy.draw = Tipo_Object.labelText Then
                        If ptCopy.directionText = "Vertical" Then
                            ptCopy.X2.X = ptCopy.X1.X + (ptCopy.font.GetHeight() * 3) / 2
                        Else
                            ptCopy.X2.X = ptCopy.X1.X + MeasureDisplayStringWidth(ptCopy.text, ptCopy.font) + 10
                        End If
                    End If
                    lstSelDrawObject.Add(ptCopy)
                    Draw()
                End If
            End If
            ' Set after the popup handling, so every left press counts as the start of a drag.
            bMouseDown = True

            If (source.nMode = Tipo_Object.multipartSelect) Or source.nMode = Tipo_Object.multipartUnite Then
                ctrlKey = True
            End If

            ' Refreshed before any coordinate is converted, in case the panel scrolled since the
            ' last event.
            HscrollX = source.Design.HorizontalScroll.Value
            VscrollY = source.Design.VerticalScroll.Value
            ' Zero means no previous position, so the first MouseMove of the drag computes no
            ' movement.
            oldLocation.Y = 0
            oldLocation.X = 0

            ' Front records (bringToFront True) now come first, so hit tests find the topmost one;
            ' Draw sorts the list back the other way for painting.
            lstDrawObject = (From i As ptObject In lstDrawObject Select i Order By Not i.bringToFront).ToList

            ' In selection mode a press on a rotate button changes the rotation; otherwise the
            ' first record hit joins the selection, and a press on empty canvas starts a marquee
            ' if nothing is selected.
            If source.nMode = Tipo_Object.selection Then
                ' Seleziona e ridimensiona un solo oggetto => primo elemento
                If lstSelDrawObject.Count = 1 Then
                    Dim pt As ptObject = lstSelDrawObject.Item(0)
                    ' The upper-left button area is 25 pixels square at X1, shifted by rotation ×
                    ' 10 like the handles; each press adds 5 degrees while the rotation is under
                    ' 180, so 36 presses take 0 to 180.
                    If (e.Location.X + HscrollX > (pt.X1.X - (pt.rotation * 10))) And (e.Location.X + HscrollX) < ((pt.X1.X + 25) - (pt.rotation * 10)) And (e.Location.Y + VscrollY > (pt.X1.Y + (pt.rotation * 10))) And (e.Location.Y + VscrollY) < ((pt.X1.Y + 25) + (pt.rotation * 10)) And Not pt.draw = Tipo_Object.bullone And Not pt.draw = Tipo_Object.ellipse And Not pt.draw = Tipo_Object.labelText Then
                        ' At 180 or more, the press does nothing, and Exit Sub still stops it from
                        ' selecting or dragging.
                        If pt.rotation < 180 Then
                            pt.rotation += 5
                            ' The committed entry with this name is replaced by the updated
                            ' record, and the selection is rebuilt around it.
                            For Each pto As ptObject In lstDrawObject
                                If pto.name = pt.name Then
                                    lstDrawObject.Remove(pto)
                                    lstSelDrawObject.Clear()
                                    lstDrawObject.Add(pt)
                                    lstSelDrawObject.Add(pt)

                                    Draw()
                                    Return
                                End If
                            Next
                        End If
                        ' A press on a rotate button never starts a drag or changes the selection,
                        ' even when the rotation is already at its limit.
                        Exit Sub
                    ElseIf (e.Location.X + HscrollX > (pt.X2.X - (pt.rotation * 10))) And (e.Location.X + HscrollX) < ((pt.X2.X + 25)) And (e.Location.Y + VscrollY > (pt.X2.Y - 10 + (pt.rotation * 10))) And (e.Location.Y + VscrollY) < ((pt.X2.Y + 21) + (pt.rotation * 10)) And Not pt.draw = Tipo_Object.bullone And Not pt.draw = Tipo_Object.ellipse And Not pt.draw = Tipo_Object.labelText Then
                        If pt.rotation > 0 Then
                            pt.rotation -= 5
                            If pt.rotation < 0 Then
                                pt.rotation = 0
                            End If
                            For Each pto As ptObject In lstDrawObject
                                If pto.name = pt.name Then
                                    lstDrawObject.Remove(pto)
                                    lstSelDrawObject.Clear()
                                    lstDrawObject.Add(pt)
                                    lstSelDrawObject.Add(pt)

                                    Draw()
                                    Return
                                End If
                            Next
                        End If
                        Exit Sub
                    End If

                End If

                ' A hit is added to the existing selection rather than replacing it; Escape clears
                ' the selection. A drag after the hit moves everything selected.
                For Each pt As ptObject In lstDrawObject
                    If InRegion(e, pt) Then
                        AddSelectionObject(pt)
                        Draw()
                        Return
                    End If
                Next

                ' A marquee starts only on empty canvas with nothing selected; MouseMove then
                ' grows it and adds each record it fully encloses.
                If lstSelDrawObject.Count = 0 Then
                    bInSelect = True
                    ptSelAll = New Point(e.Location.X + HscrollX, e.Location.Y + VscrollY)
                    oldLocation.X = 0

                    For Each pt As ptObject In lstDrawObject
                        If InRegion(e, pt) Then
                            AddSelectionObject(pt)
                        End If
                    Next
                    Draw()
                Else
                    ' With a selection present and no record hit, the drag moves the existing
                    ' selection through UpdateDesign instead of drawing a marquee.
                    bInSelect = False
                End If
            Else

                ' ptObjectC is reset and starts at the click point, under a new name.
                ptObjectC = Nothing
                ptObjectC.X1.X = e.Location.X + HscrollX
                ptObjectC.X1.Y = e.Location.Y + VscrollY
                ptObjectC.name = NewName()
                ' orderDesign is one past the current count; Ctrl+Z restores deleted records in
                ' descending orderDesign.
                ptObjectC.orderDesign = lstDrawObject.Count + 1
                ptObjectC.dCube = 50
                ' The first click shows the text box at the click point; a click while it is
                ' visible commits the typed text.
                If source.nMode = Tipo_Object.labelText Then
                    If editText.Visible = False Then
                        editText.Location = New Point(e.Location.X + HscrollX, e.Location.Y + VscrollY)
                        editText.Visible = True
                        editText.ForeColor = source._designSettings.DesignForeColor
                        editText.BackColor = source._designSettings.DesignBackColor
                        editText.Font = New Font(source._designSettings.DesignFont.Name, source._designSettings.DesignFont.Size)
                        ptObjectC.directionText = source._designSettings.DesignDirectionText
                        editText.Select()
                    Else
                        ' Committing here resets the text box to empty before focus returns to the
                        ' panel, so the Leave event that follows only hides the box.
                        editTextLeave(sender, e)
                    End If
                    Return
                End If

                ' The fill itself is done by the next Draw, which finds the record under this
                ' point.
                If source.nMode = Tipo_Object.paintBucket Then
                    ptFill.X = e.Location.X + HscrollX
                    ptFill.Y = e.Location.Y + VscrollY
                End If

                ' Each left click adds one vertex; a click with any other button finishes the
                ' curve.
                If source.nMode = Tipo_Object.Curve Then
                    lstCurveDrawObject.Add(New PointF(e.Location.X + HscrollX, e.Location.Y + VscrollY))
                End If

                Draw()
            End If

        Else
            ' FinalizeCurveDraw does nothing outside curve mode.
            FinalizeCurveDraw()

        End If
    End Sub

    ''' <summary>
    ''' Turns the clicked points into one committed Curve record with the design colours, a width-1
    ''' solid pen and the design texture. bFinalizeDrawCurve is set afterwards, and while it stays
    ''' True, further calls add nothing.
    ''' </summary>
    Public Sub FinalizeCurveDraw()
        ' The flag is not cleared in this class, so another curve needs other code to reset it.
        If source.nMode = Tipo_Object.Curve And Not bFinalizeDrawCurve Then
            Dim ptCurve As New ptObject
            ptCurve.name = NewName()
            ptCurve.orderDesign = lstDrawObject.Count + 1
            ptCurve.lstPtCurve = New ArrayList
            For Each pt In lstCurveDrawObject
                ' A point with X or Y exactly 0 is left out, so a click on the bitmap's top row or
                ' left column adds no vertex. With no clicks the record is still added, with an
                ' empty point list.
                If Not (pt.X = 0 Or pt.Y = 0) Then
                    ptCurve.lstPtCurve.Add(pt)
                End If
            Next
            ptCurve.penLine = New Pen(source._designSettings.DesignForeColor, 1)
            ptCurve.penSize = 1.0F
            ptCurve.bringToFront = True
            ptCurve.ForeColor = source._designSettings.DesignForeColor
            ptCurve.FillColor = source._designSettings.DesignFillColor
            ptCurve.FillColor2 = source._designSettings.DesignFillColor2
            ptCurve.penStyle = Principal.SOLID_STYLE
            ptCurve.draw = Tipo_Object.Curve
            ptCurve.brushBitmap = source._designSettings.DesignBitmap

            ' Sets X1 and X2 to the points' bounding box, which the hit tests and the selection
            ' box use.
            calcolaMinMaxCurve(ptCurve)

            lstDrawObject.Add(ptCurve)
            lstCurveDrawObject.Clear()
            Draw()
            ' Set after Draw, so the finished curve is painted before further calls are blocked.
            bFinalizeDrawCurve = True
        End If
    End Sub

    ''' <summary>
    ''' Handles, in order: the marquee, handle hover on a single selection, the bucket cursor, then,
    ''' while the button is held, resize, moving the selection, the Pen trail and shape previews.
    ''' Nothing runs while the label box is visible.
    ''' </summary>
    Public Sub MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        HscrollX = source.Design.HorizontalScroll.Value
        VscrollY = source.Design.VerticalScroll.Value
        ' Stored in bitmap coordinates for drawPosition.
        CurrentMouseX = e.Location.X + HscrollX
        CurrentMouseY = e.Location.Y + VscrollY
        If editText.Visible = False Then
            ' ptSelAll is cleared by every MouseUp, so this branch runs only during a drag that
            ' MouseDown started on empty canvas.
            If bMouseDown And Not ptSelAll = Nothing And bInSelect Then
                ptSelAllF = New Point(e.Location.X + HscrollX, e.Location.Y + VscrollY)
                ' Records are only added here, never removed, so shrinking the marquee back does
                ' not deselect them.
                For Each pt As ptObject In lstDrawObject
                    If pt.draw = Tipo_Object.Curve Then
                        calcolaMinMaxCurve(pt)
                        ' Containment is strict and assumes a drag right and down. With a press at
                        ' (10,10) and the cursor at (300,200), a curve whose box runs from (50,40)
                        ' to (250,180) is selected.
                        If ptSelAll.X < pt.X1.X And ptSelAllF.X > pt.X2.X And ptSelAll.Y < pt.X1.Y And ptSelAllF.Y > pt.X2.Y Then
                            AddSelectionObject(pt)
                        End If
                    Else
                        If pt.X1.X > ptSelAll.X And pt.X1.Y > ptSelAll.Y And pt.X2.X < ptSelAllF.X And pt.X2.Y < ptSelAllF.Y Then
                            AddSelectionObject(pt)
                        End If
                    End If
                Next
                Draw()
                Return
            End If

            ' Hovering with no button held over the single selected record sets the cursor and one
            ' resize flag for whichever handle is under it; the first matching handle wins.
            If lstSelDrawObject.Count = 1 And source.nMode = Tipo_Object.selection And Not bMouseDown Then

                ' Principal's ResetResize runs on every hover move, before the handle tests below
                ' may set one of the nResize flags.
                source.ResetResize() ' Non sta facendo resize

                Dim pt As ptObject = lstSelDrawObject.Item(0)
                calcolaMinMaxCurve(pt) ' Recupera max/min point
                ' se non è un curve ode è un oggetto premuto setta il cursore
                If (e.Location.X + HscrollX > pt.X2.X - 10) And (e.Location.X + HscrollX) < pt.X2.X And (e.Location.Y + VscrollY > pt.X1.Y - 10 + (pt.rotation * 10)) And (e.Location.Y + VscrollY) < (pt.X1.Y + 10 + (pt.rotation * 10)) Then
                    source.Cursor = Cursors.Hand
                    If Not poMenu.isVisible Then
                        poMenu.GetPopupMenuStyleLines(pt, source.Design, pt.X2.X - HscrollX, pt.X1.Y - VscrollY + (pt.rotation * 10), source._objSettings)
                    End If

                    Return

                ElseIf pt.draw <> Tipo_Object.labelText Then
                    ' The top handle zone is 10 pixels wide from the top edge's midpoint and 20
                    ' tall around the edge: for X1 (100,100) and X2 (200,150), x from 150 to 160
                    ' and y from 90 to 110.
                    If (e.Location.X + HscrollX > (pt.X1.X - (pt.rotation * 10)) + (((pt.X2.X - (pt.X1.X - (pt.rotation * 10))) / 2))) And (e.Location.X + HscrollX) < ((pt.X1.X - (pt.rotation * 10)) + (((pt.X2.X - (pt.X1.X - (pt.rotation * 10))) / 2)) + 10) And (e.Location.Y + VscrollY > (pt.X1.Y - 10 + (pt.rotation * 10))) And (e.Location.Y + VscrollY) < (pt.X1.Y + 10 + (pt.rotation * 10)) Then
                        source.Cursor = Cursors.SizeNS
                        source.nResizeUp = True
                        objResize = pt
                        Return
                    End If

                    ' The bottom handle is the same zone around the bottom edge, y from 140 to 160
                    ' in the same example.
                    If (e.Location.X + HscrollX > (pt.X1.X - (pt.rotation * 10)) + (((pt.X2.X - (pt.X1.X - (pt.rotation * 10))) / 2))) And (e.Location.X + HscrollX) < ((pt.X1.X - (pt.rotation * 10)) + (((pt.X2.X - (pt.X1.X - (pt.rotation * 10))) / 2)) + 10) And (e.Location.Y + VscrollY > (pt.X2.Y - 10 + (pt.rotation * 10))) And (e.Location.Y + VscrollY) < (pt.X2.Y + 10 + (pt.rotation * 10)) Then
                        source.Cursor = Cursors.SizeNS
                        source.nResizeDown = True
                        objResize = pt
                        Return
                    End If

                    ' The left handle starts 5 pixels left of X1.X and runs 10 pixels down from
                    ' the side's midpoint.
                    If ((e.Location.X + HscrollX > (pt.X1.X - 5 - (pt.rotation * 10))) And (e.Location.X + HscrollX) < (pt.X1.X + 10 - (pt.rotation * 10))) And (e.Location.Y + VscrollY > (pt.X1.Y + (((pt.X2.Y - pt.X1.Y) / 2)) + (pt.rotation * 10))) And (e.Location.Y + VscrollY) < (pt.X1.Y + (((pt.X2.Y - pt.X1.Y) / 2)) + 10 + (pt.rotation * 10)) Then
                        source.Cursor = Cursors.SizeWE
                        source.nResizeLeft = True
                        objResize = pt
                        Return
                    End If

                    ' The right handle runs from X2.X to 10 pixels beyond it, at the same height
                    ' as the left one.
                    If ((e.Location.X + HscrollX) > pt.X2.X And (e.Location.X + HscrollX) < (pt.X2.X + 10)) And (e.Location.Y + VscrollY > pt.X1.Y + (((pt.X2.Y - pt.X1.Y) / 2)) + (pt.rotation * 10)) And (e.Location.Y + VscrollY) < (pt.X1.Y + (((pt.X2.Y - pt.X1.Y) / 2)) + 10 + (pt.rotation * 10)) Then
                        source.Cursor = Cursors.SizeWE
                        source.nResizeRight = True
                        objResize = pt
                        Return
                    End If
                End If
            End If

            ' Source mode fill
            If source.nMode = Tipo_Object.paintBucket And source.Cursor <> cursorFill Then
                source.Cursor = cursorFill
            End If

            If bMouseDown Then

                ''' Ridimensionamento
                '''''''''''''''''''''''''
                If source.IsInResize() And objResize.name IsNot Nothing Then

                    ' For a curve, points near the left edge are pulled along with it.
                    If source.nResizeLeft Then
                        objResize.X1.X = e.Location.X + HscrollX
                        UpdateLstCurveXLeft(objResize)
                    End If
                    If source.nResizeRight Then
                        objResize.X2.X = e.Location.X + HscrollX
                    End If
                    If source.nResizeUp Then
                        objResize.X1.Y = e.Location.Y + VscrollY
                    End If

                    If source.nResizeDown Then
                        objResize.X2.Y = e.Location.Y + VscrollY
                    End If

                    ' During the drag the resized object is kept only in the selection and
                    ' preview lists; MouseUp adds it back to lstDrawObject. The Return skips
                    ' the move code below.
                    For Each pt As ptObject In lstDrawObject
                        If pt.name = objResize.name Then
                            lstDrawObject.Remove(pt)
                            Exit For
                        End If
                    Next
                    If objResize.name IsNot Nothing Then
                        lstSelDrawObject.Clear()
                        lstSelDrawObject.Add(objResize)
                        lstTempDrawObject.Add(objResize)
                    End If
                    Draw()
                    Return
                End If

                ' Reset diff
                diffX = 0
                ' Example: last position (200,100) and current (207,96) give diffX 7 and diffY -4.
                If oldLocation.X <> 0 Then
                    diffX = e.Location.X + HscrollX - oldLocation.X
                End If
                diffY = 0
                If oldLocation.Y <> 0 Then
                    diffY = e.Location.Y + VscrollY - oldLocation.Y
                End If

                ' Reserve diff position old/new
                oldLocation.Y = e.Location.Y + VscrollY
                ' This must happen before UpdateDesign, which moves records only when oldLocation
                ' equals the point it is given.
                oldLocation.X = e.Location.X + HscrollX

                ' The selected records shift by diffX and diffY.
                If source.nMode = Tipo_Object.selection Then
                    source.Cursor = Cursors.SizeAll
                    UpdateDesign(New Point(e.Location.X + HscrollX, e.Location.Y + VscrollY))
                End If

                ' Every move event commits a new Pen figure at the cursor directly to
                ' lstDrawObject, so a drag leaves a trail of them, each under its own name.
                If source.nMode = Tipo_Object.Pen Then
                    ptObjectC = Nothing
                    source.Cursor = New Cursor("Pen.cur")
                    ptObjectC.name = NewName()
                    ptObjectC.orderDesign = lstDrawObject.Count + 1
                    ptObjectC.X1.X = e.Location.X + HscrollX
                    ptObjectC.X1.Y = e.Location.Y + VscrollY
                    ptObjectC.X2.X = e.Location.X + HscrollX
                    ptObjectC.X2.Y = e.Location.Y + VscrollY
                    ptObjectC.penLine = New Pen(source._designSettings.DesignForeColor, 1)
                    ptObjectC.penSize = 1.0F
                    ptObjectC.bringToFront = True
                    ptObjectC.ForeColor = source._designSettings.DesignForeColor
                    ptObjectC.FillColor = source._designSettings.DesignFillColor
                    ptObjectC.FillColor2 = source._designSettings.DesignFillColor2
                    ptObjectC.penStyle = Principal.SOLID_STYLE
                    ptObjectC.draw = source.nMode
                    lstDrawObject.Add(ptObjectC)
                ElseIf source.nMode > 0 And source.nMode < Tipo_Object.paintBucket And ptObjectC.name IsNot Nothing Then
                    source.Cursor = New Cursor("Pen.cur")
                    ptObjectC.X2.X = e.Location.X + HscrollX
                    ptObjectC.X2.Y = e.Location.Y + VscrollY
                    ptObjectC.penLine = New Pen(source._designSettings.DesignForeColor, 1)
                    ptObjectC.penSize = 1.0F
                    ptObjectC.bringToFront = True
                    ptObjectC.ForeColor = source._designSettings.DesignForeColor
                    ptObjectC.FillColor = source._designSettings.DesignFillColor
                    ptObjectC.FillColor2 = source._designSettings.DesignFillColor2
                    ptObjectC.penStyle = Principal.SOLID_STYLE
                    ptObjectC.brushBitmap = source._designSettings.DesignBitmap
                    ptObjectC.draw = source.nMode
                    lstTempDrawObject.Add(ptObjectC)
                End If
                ' Draw paints the queued preview once and then empties the temp list.
                Draw()

            End If

        End If
    End Sub

    ''' <summary>
    ''' Moves the curve points that lie within 5 pixels of the new left edge. With X1.X at 100, a
    ''' point at 103 goes to 100, one at 98 goes to 96, and one at 110 stays.
    ''' </summary>
    Private Sub UpdateLstCurveXLeft(ByRef obj As ptObject)
        If obj.draw = Tipo_Object.Curve Then
            Dim lstTemp As New ArrayList
            For pos As Integer = 0 To obj.lstPtCurve.Count() - 1
                Dim pf As PointF
                pf = obj.lstPtCurve(pos)
                ' Points more than 5 pixels from the edge are kept as they are.
                If Math.Abs((obj.X1.X - pf.X)) < 5 Then
                    If obj.X1.X > pf.X + 5 Then
                        pf.X = pf.X + Math.Abs(obj.X1.X - pf.X)
                    End If
                    If obj.X1.X < pf.X + 5 Then
                        pf.X = pf.X - Math.Abs(obj.X1.X - pf.X)
                    End If
                End If
                lstTemp.Add(pf)
            Next
            ' PointF is a structure, so each changed point is written back by refilling the list
            ' from lstTemp.
            obj.lstPtCurve.Clear()
            For Each pf As Object In lstTemp
                obj.lstPtCurve.Add(pf)
            Next
        End If
    End Sub

    Private Sub UpdateLstCurveXRight(ByRef obj As ptObject)
        If obj.draw = Tipo_Object.Curve Then
            Dim lstTemp As New ArrayList
            For pos As Integer = 0 To obj.lstPtCurve.Count() - 1
                Dim pf As PointF
                pf = obj.lstPtCurve(pos)
                pf.X = pf.X
                lstTemp.Add(pf)
            Next
            obj.lstPtCurve.Clear()
            For Each pf As Object In lstTemp
                obj.lstPtCurve.Add(pf)
            Next
        End If
    End Sub

    Private Sub UpdateLstCurveYUp(ByRef obj As ptObject)
        If obj.draw = Tipo_Object.Curve Then
            Dim lstTemp As New ArrayList
            For pos As Integer = 0 To obj.lstPtCurve.Count() - 1
                Dim pf As PointF
                pf = obj.lstPtCurve(pos)
                pf.Y = pf.Y
                lstTemp.Add(pf)
            Next
            obj.lstPtCurve.Clear()
            For Each pf As Object In lstTemp
                obj.lstPtCurve.Add(pf)
            Next
        End If
    End Sub

    Private Sub UpdateLstCurveYDown(ByRef obj As ptObject)
        If obj.draw = Tipo_Object.Curve Then
            Dim lstTemp As New ArrayList
            For pos As Integer = 0 To obj.lstPtCurve.Count() - 1
                Dim pf As PointF
                pf = obj.lstPtCurve(pos)
                pf.Y = pf.Y
                lstTemp.Add(pf)
            Next
            obj.lstPtCurve.Clear()
            For Each pf As Object In lstTemp
                obj.lstPtCurve.Add(pf)
            Next
        End If
    End Sub

    Private Sub Resize(ByVal sender As Object, ByVal e As EventArgs)
        Draw()
    End Sub

    ''' <summary>
    ''' Escape calls this; it empties the selection and redraws, leaving the drawing itself
    ''' unchanged.
    ''' </summary>
    Public Sub deselectAll()
        lstSelDrawObject.Clear()
        Draw()
    End Sub

    ''' <summary>
    ''' Enter commits the label only while the box is shown.
    ''' </summary>
    Private Sub editTextKeydown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            If editText.Visible = True Then
                editTextLeave(sender, e)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Commits the typed text as a label record at ptObjectC's X1, under a fresh name, with the
    ''' design font, colours and texture, then hides the box.
    ''' </summary>
    Private Sub editTextLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Text of spaces only commits nothing; the box is just hidden.
        If Not Trim(editText.Text) = "" Then

            ' The name is taken at commit time, so a record created elsewhere in the meantime
            ' cannot share it.
            ptObjectC.name = NewName()
            ptObjectC.orderDesign = lstDrawObject.Count + 1
            ptObjectC.text = editText.Text
            ptObjectC.text.Trim()
            ptObjectC.draw = Tipo_Object.labelText
            ptObjectC.ForeColor = source._designSettings.DesignForeColor
            editText.Text = ""
            ptObjectC.font = New Font(source._designSettings.DesignFont.Name, source._designSettings.DesignFont.Size)
            ptObjectC.bringToFront = True
            ptObjectC.brushBitmap = source._designSettings.DesignBitmap
            ptObjectC.penStyle = Principal.SOLID_STYLE
            ptObjectC.FillColor = source._designSettings.DesignFillColor
            ptObjectC.FillColor2 = source._designSettings.DesignFillColor2

            ' X2.X is only an estimate: a horizontal 12-point "Hello" gives X1.X + 12 × 5 + 10 =
            ' X1.X + 70; vertical text gets 1.5 line heights.
            If (ptObjectC.directionText = "Vertical") Then
                ptObjectC.X2.X = ptObjectC.X1.X + ((ptObjectC.font.GetHeight() * 3) / 2)
            Else
                ptObjectC.X2.X = ptObjectC.X1.X + ptObjectC.font.Size * Len(ptObjectC.text) + 10
            End If
            lstDrawObject.Add(ptObjectC)
            editText.Visible = False
            ' Focus goes back to the panel so key events reach the canvas again.
            source.Design.Select()
        Else
            ' The text box may still hold spaces, which the next label will start with.
            editText.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Ends any drag. In a shape mode it completes and commits ptObjectC with X2 at the release
    ''' point; at the end of a resize it commits objResize. It then redraws.
    ''' </summary>
    Public Sub MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        source.Cursor = Nothing
        ptSelAll = Nothing
        ptSelAllF = Nothing
        ' Ctrl+Z works only while Control stays held between clicks, since every release clears
        ' it.
        ctrlKey = False
        HscrollX = source.Design.HorizontalScroll.Value
        VscrollY = source.Design.VerticalScroll.Value
        If Not source.nMode = Tipo_Object.paintBucket Then
            source.Cursor = Cursors.Default
        End If
        bMouseDown = False
        ' Curve and Pen records are committed elsewhere, and a resize is handled in the Else
        ' branch.
        If source.nMode > 0 And source.nMode < Tipo_Object.paintBucket And Not source.IsInResize() And Not source.nMode = Tipo_Object.Curve And Not source.nMode = Tipo_Object.Pen Then
            ptObjectC.X2.X = e.Location.X + HscrollX
            ptObjectC.X2.Y = e.Location.Y + VscrollY
            ptObjectC.brushBitmap = ""
            ' The XORIG points keep the drawn endpoints so Rotate can rebuild a line from them.
            ptObjectC.XORIG1.X = ptObjectC.X1.X
            ptObjectC.XORIG2.X = ptObjectC.X2.X
            ptObjectC.XORIG1.Y = ptObjectC.X1.Y
            ptObjectC.XORIG2.Y = ptObjectC.X2.Y
            ptObjectC.rotation = 0
            ptObjectC.penLine = New Pen(source._designSettings.DesignForeColor, 1)
            ptObjectC.brushBitmap = source._designSettings.DesignBitmap
            ptObjectC.penStyle = Principal.SOLID_STYLE
            ptObjectC.penSize = 1.0F
            ptObjectC.dCube = 50
            ptObjectC.draw = source.nMode
            ptObjectC.brightness = 1.2F
            ptObjectC.contrast = 1.0
            ptObjectC.gamma = 1.0
            ' Every shape committed here gets the currently loaded image in its bitmap field,
            ' whatever its kind.
            ptObjectC.bitmap = source.imageBitmap
            ptObjectC.bringToFront = True

            ' A click without a drag still commits a record, with X2 equal to X1.
            ptObjectC.name = NewName()
            ptObjectC.orderDesign = lstDrawObject.Count + 1
            lstDrawObject.Add(ptObjectC)
            ' Reset so the next MouseMove cannot update a committed record through ptObjectC.
            ptObjectC = Nothing
        Else
            ' The committed copy is replaced by the resized record, which MouseMove had kept only
            ' in the selection and preview lists.
            If source.IsInResize() Then
                For Each pt As ptObject In lstDrawObject
                    If pt.name = objResize.name Then
                        lstDrawObject.Remove(pt)
                        Exit For
                    End If
                Next
                If objResize.name IsNot Nothing Then
                    lstDrawObject.Add(objResize)
                End If
                ' A cleared name marks that no resize is pending.
                objResize.name = Nothing
            End If
        End If

        Draw()
    End Sub

    ''' <summary>
    ''' Asks for a file name and writes one XML record per committed record. Each record's bitmap is
    ''' saved beside the XML as objBitmap1.bmp, objBitmap2.bmp and so on, numbered in list order.
    ''' </summary>
    Public Sub SalvaProgetto()
        Dim saveFileDialog = New SaveFileDialog()
        Dim strFileName As String = ""
        saveFileDialog.Title = "Salva progetto"
        saveFileDialog.InitialDirectory = "c:"
        saveFileDialog.Filter = "xml files (*.xml)|*.xml|All files (*.*)|*.*"
        ' Index 2 preselects "All files", the second filter entry.
        saveFileDialog.FilterIndex = 2
        saveFileDialog.RestoreDirectory = True
        If (saveFileDialog.ShowDialog() = DialogResult.OK) Then
            strFileName = saveFileDialog.FileName
        End If

        If Not Trim(strFileName) = "" Then
            ' Any dot anywhere in the chosen path counts, including one in a folder name:
            ' "C:\work.v2\plan" is saved without ".xml".
            Dim k As Integer = InStr(1, strFileName, ".", CompareMethod.Text)
            If k <= 0 Then
                strFileName = strFileName & ".xml"
            End If

            Dim settings As XmlWriterSettings = New XmlWriterSettings()
            settings.Indent = True
            settings.NewLineOnAttributes = True

            ' Image files go to the XML's folder, and each record stores their full path; saving
            ' again numbers them from 1 and overwrites files of the same name.
            Dim pathString As String = IO.Path.GetDirectoryName(strFileName)
            Dim writer As XmlWriter = XmlWriter.Create(strFileName, settings)
            writer.WriteStartDocument()
            writer.WriteStartElement("Project") ' <Project>
            k = 1
            ' Each object is written as a flat run of elements with no wrapper, ending with
            ' PenLineColor, which LoadProject treats as the end of a record. Curve points are
            ' written as "x y" pairs separated by ";", colours as ARGB numbers.
            For Each pt As ptObject In lstDrawObject
                If pt.penLine Is Nothing Then
                    pt.penLine = New Pen(Color.Black)
                End If
                writer.WriteElementString("name", pt.name)
                writer.WriteElementString("draw", pt.draw)
                writer.WriteElementString("X1X", pt.X1.X)
                writer.WriteElementString("X1Y", pt.X1.Y)
                writer.WriteElementString("X2X", pt.X2.X)
                writer.WriteElementString("X2Y", pt.X2.Y)
                If Not pt.bitmap Is Nothing Then
                    pt.bitmap.Save(IO.Path.Combine(pathString, "objBitmap" & k & ".bmp"), System.Drawing.Imaging.ImageFormat.Bmp)
                    writer.WriteElementString("Bitmap", IO.Path.Combine(pathString, "objBitmap" & k & ".bmp"))
                    k += 1
                Else
                    writer.WriteElementString("Bitmap", "")
                End If
                writer.WriteElementString("text", pt.text)
                ' FontConverter writes an invariant string such as "Arial, 12pt", which
                ' LoadProject reads back with the same converter.
                writer.WriteElementString("font", If(pt.font Is Nothing, "", New FontConverter().ConvertToInvariantString(pt.font)))
                writer.WriteElementString("directionText", pt.directionText)
                ' Two points are written as "10 20;30 40". The numbers are turned into text with
                ' the current culture, which CSng in LoadProject also uses.
                writer.WriteElementString("curve", If(pt.lstPtCurve Is Nothing, "", String.Join(";", pt.lstPtCurve.Cast(Of PointF).Select(Function(c) c.X & " " & c.Y))))
                ' ToArgb packs a colour into one signed integer, so opaque white is written as -1.
                writer.WriteElementString("ForeColor", pt.ForeColor.ToArgb)
                writer.WriteElementString("FillColor", pt.FillColor.ToArgb)
                writer.WriteElementString("FillColor2", pt.FillColor2.ToArgb)
                writer.WriteElementString("brushBitmap", pt.brushBitmap)
                writer.WriteElementString("penSize", pt.penSize)
                writer.WriteElementString("penStyle", pt.penStyle)
                writer.WriteElementString("dCube", pt.dCube)
                writer.WriteElementString("rotation", pt.rotation)
                writer.WriteElementString("brightness", pt.brightness)
                writer.WriteElementString("contrast", pt.contrast)
                writer.WriteElementString("gamma", pt.gamma)

                writer.WriteElementString("PenLineColor", pt.penLine.Color.ToString)
            Next
            writer.WriteEndElement() ' </Project>
            writer.WriteEndDocument()
            ' The file is complete only after Close; an error before it leaves the writer open.
            writer.Flush()
            writer.Close()
        End If


    End Sub

    ''' <summary>
    ''' Asks for a file and appends its records to the drawing. Records are delimited by their name
    ''' and PenLineColor elements, not by any wrapping element.
    ''' </summary>
    Public Sub LoadProject()
        Dim openDialog = New OpenFileDialog()
        Dim strFileName As String = ""
        openDialog.Title = "Apri progetto"
        openDialog.InitialDirectory = "c:"
        openDialog.Filter = "xml files (*.xml)|*.xml|All files (*.*)|*.*"
        openDialog.FilterIndex = 2
        openDialog.RestoreDirectory = True
        If (openDialog.ShowDialog() = DialogResult.OK) Then
            strFileName = openDialog.FileName
        End If

        If Not strFileName = "" Then

            ' Objects read are appended to the current drawing; nothing is cleared first.
            ' Each record starts with the fill colours, pen and picture settings that the
            ' canvas gives a new object, so a file written without them still draws; the
            ' elements that follow replace them. Other unsaved fields keep their defaults.
            ' bringToFront, for example, stays False, so loaded objects sort beneath those
            ' drawn in this session.
            Dim reader = XmlReader.Create(strFileName)
            ' pt starts as a blank record and is replaced by a new one after each PenLineColor.
            Dim pt As New ptObject
            pt = Nothing
            ' X1 and X2 are built only when X2Y arrives, from the four latest values, so X1X, X1Y
            ' and X2X must come before X2Y; a missing one keeps the previous record's value.
            Dim x1x As Integer = 0
            Dim x1y As Integer = 0
            Dim x2x As Integer = 0
            Dim x2y As Integer = 0

            ' Read moves to the next node; the Ifs below look at the node that is current.
            While (reader.Read())
                Dim _read As Boolean = False
                If reader.NodeType = XmlNodeType.Element Then

                    ' ReadElementString leaves the reader on the node after the element. Each
                    ' following If tests that node again, so with the tests in the order
                    ' SalvaProgetto writes the fields, adjacent fields can be read in one pass.
                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "name" Then
                        pt.name = reader.ReadElementString
                        pt.FillColor = source._designSettings.DesignFillColor
                        pt.FillColor2 = source._designSettings.DesignFillColor2
                        pt.penSize = 1.0F
                        pt.penStyle = Principal.SOLID_STYLE
                        pt.dCube = 50
                        pt.brightness = 1.2F
                        pt.contrast = 1.0
                        pt.gamma = 1.0
                        _read = True
                    End If

                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "draw" Then
                        pt.draw = CInt(reader.ReadElementString)
                        _read = True
                    End If

                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "X1X" Then
                        x1x = CInt(reader.ReadElementString)
                        _read = True
                    End If

                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "X1Y" Then
                        x1y = CInt(reader.ReadElementString)
                        _read = True
                    End If

                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "X2X" Then
                        x2x = CInt(reader.ReadElementString)
                        _read = True
                    End If

                    ' X2Y is where both corners are stored into the record.
                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "X2Y" Then
                        x2y = CInt(reader.ReadElementString)
                        pt.X1 = New Point(x1x, x1y)
                        pt.X2 = New Point(x2x, x2y)
                        _read = True
                    End If

                    ' The image is loaded from the full path saved in the file; an empty value
                    ' leaves the record without a bitmap.
                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "Bitmap" Then
                        Dim p As String = reader.ReadElementString
                        If Not p = "" Then
                            pt.bitmap = New Bitmap(p)
                        End If
                        _read = True
                    End If

                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "text" Then
                        pt.text = reader.ReadElementString
                        _read = True
                    End If

                    ' An empty font value leaves the record's font unset.
                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "font" Then
                        Dim p As String = reader.ReadElementString
                        If Not p = "" Then pt.font = New FontConverter().ConvertFromInvariantString(p)
                        _read = True
                    End If

                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "directionText" Then
                        pt.directionText = reader.ReadElementString
                        _read = True
                    End If

                    ' Each ";" item is an "x y" pair; an empty value leaves lstPtCurve unset,
                    ' which CalcolaNewPointInMoveSelection treats as a non-curve record.
                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "curve" Then
                        Dim p As String = reader.ReadElementString
                        If Not p = "" Then
                            pt.lstPtCurve = New ArrayList
                            For Each c As String In p.Split(";"c)
                                ' The pair is split on its single space into X and Y.
                                pt.lstPtCurve.Add(New PointF(CSng(c.Split(" "c)(0)), CSng(c.Split(" "c)(1))))
                            Next
                        End If
                        _read = True
                    End If

                    ' FromArgb with one integer reverses ToArgb, negative values included.
                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "ForeColor" Then
                        pt.ForeColor = Color.FromArgb(CInt(reader.ReadElementString))
                        _read = True
                    End If

                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "FillColor" Then
                        pt.FillColor = Color.FromArgb(CInt(reader.ReadElementString))
                        _read = True
                    End If

                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "FillColor2" Then
                        pt.FillColor2 = Color.FromArgb(CInt(reader.ReadElementString))
                        _read = True
                    End If

                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "brushBitmap" Then
                        pt.brushBitmap = reader.ReadElementString
                        _read = True
                    End If

                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "penSize" Then
                        pt.penSize = CSng(reader.ReadElementString)
                        _read = True
                    End If

                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "penStyle" Then
                        pt.penStyle = reader.ReadElementString
                        _read = True
                    End If

                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "dCube" Then
                        pt.dCube = CInt(reader.ReadElementString)
                        _read = True
                    End If

                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "rotation" Then
                        pt.rotation = CSng(reader.ReadElementString)
                        _read = True
                    End If

                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "brightness" Then
                        pt.brightness = CSng(reader.ReadElementString)
                        _read = True
                    End If

                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "contrast" Then
                        pt.contrast = CSng(reader.ReadElementString)
                        _read = True
                    End If

                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "gamma" Then
                        pt.gamma = CSng(reader.ReadElementString)
                        _read = True
                    End If

                    If reader.NodeType = XmlNodeType.Element AndAlso reader.Name = "PenLineColor" Then
                        Dim p As String = reader.ReadElementString
                        ' Color.ToString gives "Color [A=255, R=10, G=20, B=30]" for colors
                        ' built from ARGB values, but "Color [Black]" for named ones. Only the
                        ' first form contains "=", so a named color, such as the black pen
                        ' SalvaProgetto substitutes, leaves penLine unset and the object takes
                        ' the design fore color. In the example,
                        ' dropping the brackets and splitting on commas yields "Color A=255",
                        ' " R=10", " G=20" and " B=30", and the text after each "=" gives 255,
                        ' 10, 20 and 30.
                        If InStr(1, p, "=", CompareMethod.Text) > 0 Then
                            p = p.Replace("]", "")
                            p = p.Replace("[", "")
                            Dim Arr() As String = p.Split(CChar(","))
                            Dim aa As Integer = CInt(Arr(0).Substring(Arr(0).IndexOf("=") + 1))
                            Dim rr As Integer = CInt(Arr(1).Substring(Arr(1).IndexOf("=") + 1))
                            Dim gg As Integer = CInt(Arr(2).Substring(Arr(2).IndexOf("=") + 1))
                            Dim bb As Integer = CInt(Arr(3).Substring(Arr(3).IndexOf("=") + 1))
                            pt.penLine = New Pen(Color.FromArgb(aa, rr, gg, bb))
                        End If
                        ' PenLineColor is the last element written for each object, so
                        ' reaching it ends the record: the object is stored and a blank one is
                        ' started. A record without this element is never added to the
                        ' drawing. A file without ForeColor gives the pen colour.
                        If pt.ForeColor.IsEmpty Then pt.ForeColor = If(pt.penLine Is Nothing, source._designSettings.DesignForeColor, pt.penLine.Color)
                        lstDrawObject.Add(pt)
                        pt = Nothing
                        pt = New ptObject
                        _read = True
                    End If

                    ' When no field matched, one more Read runs on top of the loop's own, so an
                    ' unrecognised element such as Project moves the reader two nodes.
                    If Not _read Then
                        reader.Read()
                    End If

                Else
                    ' Non-element nodes are also stepped over twice per pass.
                    reader.Read()
                End If
            End While

            ' Reading stops at the end of the file; a record after the last PenLineColor is
            ' discarded.
            reader.Close()


            Draw()
        End If


    End Sub

    ''' <summary>
    ''' A click on the canvas closes the main menu through dmenu.MenuLeave.
    ''' </summary>
    Private Sub MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs)
        source.dmenu.MenuLeave()
    End Sub

    ''' <summary>
    ''' "obj" and one more than the highest number in use, counting the deleted objects that
    ''' Ctrl+Z can bring back, so a name is never given twice.
    ''' </summary>
    Private Function NewName() As String
        Dim n As Integer = 0
        For Each pt As ptObject In lstDrawObject.Concat(lstRedoDrawObject)
            ' The number is read from the fourth character on: with obj3 and obj10 in use, n
            ' becomes 10 and the next name is obj11; a name without a number counts as 0.
            n = Math.Max(n, CInt(Val(Mid(pt.name, 4))))
        Next
        Return "obj" & (n + 1)
    End Function

    ''' <summary>
    ''' Keeps the selected records as they are now, for PasteCopiedObject.
    ''' </summary>
    Public Sub CopySelectedObject()
        lstCopiedSelDrawObject.Clear()
        For Each pt As ptObject In lstSelDrawObject
            lstCopiedSelDrawObject.Add(pt)
        Next
    End Sub

    ''' <summary>
    ''' Each copied record gets a fresh name and is shifted 50 pixels left (X1.X 300 becomes 250),
    ''' then becomes the selection and joins the drawing. The tool switches to selection mode.
    ''' </summary>
    Public Sub PasteCopiedObject()
        lstSelDrawObject.Clear()
        For Each pto As Object In lstCopiedSelDrawObject
            Dim pt As New ptObject
            pt = CType(pto, ptObject)
            ' NewName sees the records already pasted in this loop, so names keep climbing: obj5,
            ' then obj6.
            pt.name = NewName()
            pt.X1.X = pt.X1.X - 50
            pt.X2.X = pt.X2.X - 50
            lstSelDrawObject.Add(pt)
            lstDrawObject.Add(pt)
        Next
        ' The copy list is emptied, so a second paste needs a new copy.
        lstCopiedSelDrawObject.Clear()
        source.setButtonSelectionSelected()
        source.nMode = Tipo_Object.selection
        Draw()

    End Sub

    ''' <summary>
    ''' Runs pending one-shot work: a paste when both bIncolla and bCopy are set, then the Clear or
    ''' Image action chosen in nMode.
    ''' </summary>
    Public Sub Update()
        ' Duplicates the selection, shifted left by the span from its leftmost X1.X to its
        ' rightmost X2.X.
        If source.bIncolla And source.bCopy Then
            Dim pX2 As Integer = 0
            Dim pX1 As Integer = 0
            For Each obj As ptObject In lstSelDrawObject
                If pX2 < obj.X2.X Then
                    pX2 = obj.X2.X
                End If
                ' Zero counts as unset, so a record at X1.X 0 does not anchor the span: with X1.X
                ' values 0 and 120, pX1 ends as 120.
                If pX1 > obj.X1.X Or pX1 = 0 Then
                    pX1 = obj.X1.X
                End If
            Next
            ' Example: a selection from X 100 to 300 gives diff 200, so a copy of a record from
            ' 100 to 180 lands at -100 to -20.
            Dim diff As Integer = pX2 - pX1
            For Each obj As ptObject In lstSelDrawObject
                Dim pto As New ptObject
                'Clone
                pto = obj
                pto.name = NewName()
                pto.orderDesign = lstDrawObject.Count + 1
                pto.X1.X = obj.X1.X - diff
                pto.X2.X = obj.X2.X - diff

                lstDrawObject.Add(pto)
                ' The flag is cleared inside the loop, so the paste is done once.
                source.bIncolla = False
            Next
            Draw()
        End If

        ' Drops any stale resize target once Principal reports no resize in progress.
        If Not source.IsInResize() Then
            objResize = Nothing
        End If

        Select Case source.nMode
            ' Clear empties the drawing, preview and curve lists and drops the loaded image,
            ' but keeps lstRedoDrawObject and the selection. It then sets nMode to NONE so this
            ' runs only once.
            Case Tipo_Object.Clear
                lstDrawObject.Clear()
                lstTempDrawObject.Clear()
                lstCurveDrawObject.Clear()
                source.imageBitmap = Nothing
                Draw()
                source.nMode = Principal.NONE
            ' A loaded image is placed once at the origin at its natural size; nMode becomes
            ' NONE afterwards.
            Case Tipo_Object.Image
                If Not source.imageBitmap Is Nothing Then
                    ptObjectC.name = NewName()
                    ptObjectC.orderDesign = lstDrawObject.Count + 1
                    ptObjectC.X1 = New Point(0, 0)
                    ptObjectC.bitmap = source.imageBitmap
                    ptObjectC.X2 = New Point(ptObjectC.X1.X + ptObjectC.bitmap.Size.Width, ptObjectC.X1.Y + ptObjectC.bitmap.Size.Height)
                    ptObjectC.draw = source.nMode

                    ptObjectC.contrast = 1.0
                    ptObjectC.gamma = 1.0
                    ptObjectC.brightness = 1.2F
                    source.nMode = Principal.NONE
                    lstDrawObject.Add(ptObjectC)
                    Draw()
                End If

        End Select
    End Sub

    ''' <summary>
    ''' Moves every selected record by diffX and diffY and rebuilds the selection from the moved
    ''' records, one per name.
    ''' </summary>
    Public Sub UpdateDesign(ByVal loc As Point)
        lstSelUpdDrawObject.Clear()
        ' Moves only when loc equals oldLocation; MouseMove stores the current position in
        ' oldLocation just before calling, so the test passes there, while any other point changes
        ' nothing.
        If Not (oldLocation.Y <> loc.Y Or oldLocation.X <> loc.X) Then
            For Each pt As ptObject In lstSelDrawObject
                movePtinSelection(pt)
            Next
            lstSelDrawObject.Clear()
            For Each pt In lstSelUpdDrawObject
                AddSelectionObject(CType(pt, ptObject))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the record moved by diffX and diffY. For a non-curve both corners shift and XORIG
    ''' follows them. For a record with a point list, a new record is built with shifted points and
    ''' only the fields copied below.
    ''' </summary>
    Private Function CalcolaNewPointInMoveSelection(ByVal pt As ptObject)
        ' Records are told apart by whether lstPtCurve is set, not by their draw kind.
        If pt.lstPtCurve Is Nothing Then

            Dim ptTemp As ptObject = pt

            If diffX > 0 Then
                With ptTemp
                    .X1.X += Math.Abs(diffX)
                    .X2.X += Math.Abs(diffX)
                End With
            ElseIf diffX < 0 Then

                With ptTemp
                    .X1.X -= Math.Abs(diffX)
                    .X2.X -= Math.Abs(diffX)
                End With

            End If

            If diffY > 0 Then
                With ptTemp
                    .X1.Y += Math.Abs(diffY)
                    .X2.Y += Math.Abs(diffY)
                End With
            ElseIf diffY < 0 Then
                With ptTemp
                    .X1.Y -= Math.Abs(diffY)
                    .X2.Y -= Math.Abs(diffY)
                End With

            End If

            ' XORIG follows the move, so a later Rotate turns a line about its new midpoint.
            ptTemp.XORIG1.X = ptTemp.X1.X
            ptTemp.XORIG2.X = ptTemp.X2.X
            ptTemp.XORIG1.Y = ptTemp.X1.Y
            ptTemp.XORIG2.Y = ptTemp.X2.Y
            Return ptTemp
        End If

        ' Only the listed fields are carried over. X1 and X2 are left out because
        ' calcolaMinMaxCurve recomputes them from the points.
        Dim ptTempL As ptObject
        ptTempL = New ptObject
        ptTempL.draw = pt.draw
        ptTempL.penLine = pt.penLine
        ptTempL.name = pt.name
        ptTempL.FillColor = pt.FillColor
        ptTempL.FillColor2 = pt.FillColor2
        ptTempL.ForeColor = pt.ForeColor
        ptTempL.brushBitmap = pt.brushBitmap
        ptTempL.penSize = pt.penSize
        ptTempL.penStyle = pt.penStyle

        ptTempL.penLine = pt.penLine
        ptTempL.draw = pt.draw
        ptTempL.lstPtCurve = New ArrayList
        ' The sign branches add diffX and diffY as they are: diffX -4 moves each point 4 pixels
        ' left.
        For Each pf In pt.lstPtCurve
            If diffX > 0 Then
                pf.X += Math.Abs(diffX)
            ElseIf diffX < 0 Then
                pf.X -= Math.Abs(diffX)
            End If
            If diffY > 0 Then
                pf.Y += Math.Abs(diffY)
            ElseIf diffY < 0 Then
                pf.Y -= Math.Abs(diffY)
            End If
            ptTempL.lstPtCurve.Add(pf)
        Next
        Return ptTempL

    End Function

    ''' <summary>
    ''' Replaces the committed record of the same name with the moved one, which goes to the end of
    ''' lstDrawObject. It then records the moved one in lstSelUpdDrawObject unless that name is
    ''' already there.
    ''' </summary>
    Private Sub movePtinSelection(ByVal pt As ptObject)
        Dim ptT As ptObject = CalcolaNewPointInMoveSelection(pt)

        ' A record without a name is never matched, so it is never replaced.
        For Each pto As ptObject In lstDrawObject
            If pto.name = pt.name And Not pto.name Is Nothing Then
                lstDrawObject.Remove(pto)
                lstDrawObject.Add(ptT)
                Exit For
            End If
        Next

        ' Checking by name keeps lstSelUpdDrawObject free of duplicates when the same name is
        ' selected twice.
        Dim bFound As Boolean = False
        For Each pto As Object In lstSelUpdDrawObject
            If ptT.name = pto.name Then
                bFound = True
                Exit For
            End If
        Next
        If Not bFound Then
            lstSelUpdDrawObject.Add(ptT)
        End If
    End Sub

    ''' <summary>
    ''' Adds the record unless a record with the same name is already selected; the search is linear
    ''' in the selection's size.
    ''' </summary>
    Public Sub AddSelectionObject(ByVal obj As ptObject)
        Dim bFound As Boolean = False
        For Each pt As ptObject In lstSelDrawObject
            If pt.name = obj.name Then
                bFound = True
                Exit For
            End If
        Next
        If bFound = False Then
            lstSelDrawObject.Add(obj)
        End If
    End Sub

    ''' <summary>
    ''' Sets X1 to the top-left and X2 to the bottom-right corner of the curve's points, rounded to
    ''' integers. A record without a point list is left unchanged, and an empty list yields (0,0)
    ''' for both corners.
    ''' </summary>
    Public Sub calcolaMinMaxCurve(ByRef pt As ptObject)
        ' Non-curve records normally have no point list, so callers may pass any kind.
        If pt.lstPtCurve Is Nothing Then
            Exit Sub
        End If
        Dim pointFX1 As Integer = 0
        Dim pointFY1 As Integer = 0
        Dim pointFX2 As Integer = 0
        Dim pointFY2 As Integer = 0
        For Each pf In pt.lstPtCurve
            ' Zero counts as unset: with points (0,5), (10,5) and (20,30), the first sets pointFX1
            ' to 0, the second replaces it with 10, and the minimum ends as 10, not 0.
            If pointFX1 = 0 Then
                pointFX1 = pf.X
            ElseIf pointFX1 > pf.X Then
                pointFX1 = pf.X
            End If
            If pointFY1 = 0 Then
                pointFY1 = pf.Y
            ElseIf pointFY1 > pf.Y Then
                pointFY1 = pf.Y
            End If
            If pointFX2 = 0 Then
                pointFX2 = pf.X
            ElseIf pointFX2 < pf.X Then
                pointFX2 = pf.X
            End If
            If pointFY2 = 0 Then
                pointFY2 = pf.Y
            ElseIf pointFY2 < pf.Y Then
                pointFY2 = pf.Y
            End If
        Next
        ' X1 and X2 are both overwritten, so for curves any stored corners are always replaced by
        ' the points' box.
        pt.X1.X = pointFX1
        pt.X2.X = pointFX2
        pt.X1.Y = pointFY1
        pt.X2.Y = pointFY2
    End Sub

    ''' <summary>
    ''' Returns the canvas bitmap itself, which the next Draw repaints.
    ''' </summary>
    Public Function getBitmap() As Bitmap
        Return bm
    End Function

End Class
