Imports System.Runtime.InteropServices

Namespace WcsLib.Bindings
''' <summary>
''' These structures are handed to native wcslib code as raw memory, so field order and field types
''' must match the C structs of the loaded wcslib.dll exactly. One added, dropped or resized field
''' shifts every later offset. Managed field names do not matter to the layout; only their order and
''' types do.
''' </summary>
Public Class WcsLibStructures

    ''' <summary>
    ''' With ByValTStr the 72 characters include the terminating null, so at most 71 characters
    ''' survive marshaling.
    ''' </summary>
    Public Structure PsCard
        Public i As Integer
        Public m As Integer
        <MarshalAs(Runtime.InteropServices.UnmanagedType.ByValTStr, sizeconst:=72)>
        Public value As String
    End Structure
    ''' <summary>
    ''' Two 4-byte ints put the double at offset 8 with no gap, which gives a 16-byte struct.
    ''' </summary>
    Public Structure PvCard
        Public i As Integer
        Public m As Integer
        Public value As Double
    End Structure
    Public Structure celprm
        Public flag As Integer
        Public offset As Integer       ' Do not use
        Public phi0 As Double
        Public theta0 As Double
        ''' <summary>
        ''' When set, this array must have exactly 4 elements. The marshaler rejects an embedded
        ''' array whose length differs from SizeConst.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=4)>
        Public [ref]() As Double
        ''' <summary>
        ''' prjprm is embedded by value rather than through a pointer, so its whole size counts
        ''' toward celprm. Any change to prjprm moves every celprm field after it.
        ''' </summary>
        Public prj As prjprm
        ' Support for a spherical rotation.              
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=5)>
        Public euler() As Double
        Public latpreq As Integer   '   Latitude of the native pole required?
        Public isolat As Integer
        ''' <summary>
        ''' IntPtr is 4 bytes in a 32-bit process and 8 bytes in a 64-bit one, so every struct
        ''' offset after this field depends on bitness. The process and wcslib.dll must have the
        ''' same bitness.
        ''' </summary>
        Public err As IntPtr
        ''' <summary>
        ''' This field only keeps the managed layout aligned with the native struct. It must stay in
        ''' place even though nothing reads it.
        ''' </summary>
        Public padding As IntPtr
    End Structure

    ''' <summary>
    ''' The array fields are bare addresses of native memory sized by naxis. Their contents can only
    ''' be read or written through Marshal calls, never through these members.
    ''' </summary>
    Public Structure linprm

        ' http://heasarc.gsfc.nasa.gov/docs/software/fitsio/c/f_user/node21.html
        ' WCS Parameters
        ' -----------------
        Public flag As Integer
        ' The ints are not initialized until wcsset() is 
        ' called. 
        Public naxis As Integer
        ''' <summary>
        ''' For naxis = 2, crpix and cdelt each address 2 doubles and pc addresses a 2 x 2 matrix of
        ''' 4 doubles.
        ''' </summary>
        Public crpix As IntPtr
        Public pc As IntPtr
        Public cdelt As IntPtr
        Public dispre As IntPtr
        Public disseq As IntPtr

        ' These are properly initialized by linset().
        Public piximg As IntPtr
        Public imgpix As IntPtr
        ''' <summary>
        ''' This and the following int flags are set by native setup code. They are only meaningful
        ''' after it has run.
        ''' </summary>
        Public i_naxis As Integer
        Public unity As Integer
        Public affine As Integer
        Public simple As Integer

        Public err As IntPtr

        ' Scratch area for lin[xs][p]().
        Public tmpcrd As IntPtr

        ' Following is a copy of the data in the preceding
        ' arrays to permit checking of the data before the
        ' linear transformation matrix is used because,
        ' during the setup phase while these variables are
        ' being set, the array variables can be in an
        ' inconsistent state.
        Public m_flag As Integer
        ''' <summary>
        ''' The m_ members are the library's own bookkeeping copies. Leave them as the native code
        ''' wrote them.
        ''' </summary>
        Public m_naxis As Integer
        Public m_crpix As IntPtr
        Public m_pc As IntPtr
        Public m_cdelt As IntPtr
        Public m_dispre As IntPtr
        Public m_disseq As IntPtr

    End Structure
    ''' <summary>
    ''' Every member up to and including the function pointers must stay in native order. celprm and
    ''' wcsprm embed this struct by value.
    ''' </summary>
    Public Structure prjprm

        'http://heasarc.gsfc.nasa.gov/docs/software/fitsio/c/f_user/node22.html
        'Projection Parameters

        ' These parameters define the transformation from 
        ' (x, y) coordinates in the plane of projection to 
        ' native coordinates (phi,theta), as defined in 
        ' WCS Paper II, and vice versa. The first six members 
        ' of the prjprm structure are to be set by the user,
        ' whereas the remainder are maintained by the prjset() 
        ' and prjbchk() routines.

        ' All angular members are in units of degrees. The 
        ' projection parameters are held in a fixed array 
        ' pv[] in which the array indices correspond directly 
        ' to the parameter indices defined in WCS Paper I.

        ' A fixed-size array shared by many spherical map 
        ' projections is defined in the prjprm struct, the 
        ' first PVN_MAX elements being private to the 
        ' projection for which the PVX_i macro is defined.

        ' There are non-zero requirements for some projection
        ' parameters if there is to be a unique correspondence 
        ' between (phi,theta) and (x,y) over the full sphere as 
        ' defined in the prjprm:

        '   PVi_1 : Slant zenithal perspective (SZP) projection(s)

        '    The distance from the center of the sphere to the 
        '    point of projection, in units of the radius of the 
        '    generating sphere (mu). The allowed values are

        '         mu > 1 for theta >= theta_x
        '         mu < 1 for theta >= theta_x

        '        for a ray from the center of the sphere through
        '        projected point (x, y) which intersects that
        '        sphere at native coordinates (phi, theta), 
        '        where theta_x ranges in theta from -90 degrees
        '        to +90 degrees.

        ' The defined parameters, restrictions, default values,
        ' initialization flags, and array indices for PVi_ma are
        ' all specified in prj.h for each of the spherical 
        ' projections. prj.h also provides macro definitions for
        ' each of the projections, defined in a consistent
        ' format, for example WCS-TAN for the gnomonic 
        ' projection, to be used in setting the ctype[] array of
        ' the wcsprm struct.

        Public flag As Integer
        ' Set to 0 by prjini(); set to 1 by prjset() or 
        ' prjbchk() when all members of the prjprm 
        ' structure are valid. Projection routines other than        
        ' prjini() call prjset() to set things up for the 
        ' particular projection.
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=4)>
        Public code() As Char

        ''' <summary>
        ''' The default of 0.0 tells the setup routine to choose the radius itself.
        ''' </summary>
        Public r0 As Double
        ' The radius of the generating sphere for the projection,
        ' in linear units.

        ' If 0.0 (default), a value will be set by the setup 
        ' routine according to the conventions of WCS Paper II 
        ' and whether the projection is conformal or equal-area.

        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=30)>
        Public pv() As Double
        ' This array is used to hold the projection parameters 
        ' defined in WCS Paper I. 
        ' pv[] associates its array elements with the required 
        ' projection parameters. For some projections certain 
        ' pv[] elements may be preset to contain default 
        ' values. The remaining (user settable) values should 
        ' be initialized to 0.0.

        Public phi0 As Double

        Public theta0 As Double

        ' The latitude of the reference point defined as that 
        ' point in (x, y) = (x0, y0) at (phi0,theta0).

        Public bounds As Integer
        ' Generally, you do not want to limit the domain of 
        ' projection or reverse projection to any particular 
        ' subset, so bounds should be initialized to 0. For 
        ' CAR, CEA, CYP, MER, SFL, COD, COE, COP, COO, and BON 
        ' projections, however, the poles are at +/-90, not +/-
        ' infinity, and for GLS, the corners of the 'x' and 'y' 
        ' ranges are at lat +/-90, not at +/-180, so bounds 
        ' should be initialized to non-zero for those 
        ' projections.
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=40)>
        Public name() As Char

        Public category As Integer
        ''' <summary>
        ''' Worked example for the positive form: parameters m = 1 and m = 2 give (1 &lt;&lt; 1) +
        ''' (1 &lt;&lt; 2) = 6.
        ''' </summary>
        Public pvrange As Integer
        ' The pvrange member was added to WCSLIB 4.3 to provide
        ' a means of defining at run time which PV parameters 
        ' are available for a particular spherical projection.
        '  It has two different non-zero interpretations:     

        '   * If positive, the value must be composed of the sum
        '     of the following for each possible m-value: 1 << m; 
        '     either for 0 <= m < 100, or the pvrange % 100 least
        '     significant of the first 100.

        '   * If negative, |pvrange| is to be interpreted just like
        '     the parameter values of TAB: namely as 100*M + m, 
        '     where M is the number of m-values and m traces the 
        '     set of legitimate values in the same fashion.

        '  Some projections have no projection parameters 
        '  whatsoever, in which case the maximum m value is 
        '  given as zero, while for others there is a well-
        '  defined number of parameters but the m values are 
        '  equal to the parameter number i.e. starting from 0 
        '  and ascending without any gaps.

        Public simplezen As Integer
        ''' <summary>
        ''' These are C ints used as flags. Any non-zero value means true.
        ''' </summary>
        Public equiareal As Integer
        Public conformal As Integer
        ''' <summary>
        ''' The C name is a keyword in Visual Basic, hence the different managed name. Renaming it
        ''' has no effect on layout.
        ''' </summary>
        Public isGlobal As Integer
        Public divergent As Integer
        ' true if the projection is known to diverge for any
        Public x0 As Double
        Public y0 As Double
        ' Offset in x and y.

        ' In working with a projection, it is sometimes 
        ' convenient to ignore the offset in the plane of 
        ' projection and just work in the native coordinate 
        ' system at (0, 0) in the (x, y) plane. WCSLIB 
        ' projection routines provide up to four possible 
        ' options to set x0 and y0, as explained in the 
        ' following table.

        Public err As IntPtr

        ''' <summary>
        ''' Alignment padding that must be kept, like the padding in celprm.
        ''' </summary>
        Public padding As IntPtr

        ''' <summary>
        ''' Exactly 10 doubles must be held here inline.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=10)>
        Public w() As Double
        ' The fixed-size array w[] is used internally by the 
        ' projection routines to hold intermediate values that 
        ' are a function solely of the projection parameters
        ' and do not need to be recomputed for each 
        ' coordinate. In most circumstances it is of no 
        ' interest to the user; however, the first 10 elements
        ' are freely available and are guaranteed not to be 
        ' used by WCSLIB (up to version 4.19).

        Public m As Integer
        ''' <summary>
        ''' m and n are plain ints read by the tabular projections, which require m &gt;= n.
        ''' </summary>
        Public n As Integer
        ' Parameters defining the size and indexing of the tabular 
        ' (m, n) -> (x, y) lookup table.
        '* TPN projection The size of the lookup table along 
        '  each axis is (m, n). To guarantee one-to-one indexing, 
        '  it is required that m >= n, exceptions being flagged 
        '  with an error. 
        '* TPD projection when the distortion function is 
        '  tabulated by the same (m, n) -> (x, y) map, a global
        '  variable tpd_m equal to m is defined in tpd.c. In 
        '  this case, longitude is indexed by the first axis, 
        '  while in TPN longitude is indexed by the second axis.
        '  For all other tabular projections, the tabular array 
        '  is indexed such that n consecutive values of the 
        '  along-axis coordinate correspond to a given value 
        '  of the across-axis coordinate, with m such ranges 
        '  in total. These definitions ensure that the tabular 
        '  array is indexed in the same order as FITS image 
        '  data. 
        ' This is for use by TPN and TPD for conveniently extracting 
        ' the (m, n) -> (x, y) map from the pv array. It 
        ' contains the same (m, n) -> (x, y) map in the same
        ' locations as pv except formatted in a two- 
        ' dimensional array for indexing as:
        '   XTAB = TABPTR[m][n]
        '   YTAB = TABPTR[m][m+n]

        Public prjx2s As IntPtr
        ' Pointer to a function that transforms projection-
        ' specific (x, y) coordinates to native (phi, theta) 
        ' coordinates, with the signature,
        ' int (*prjx2s)(PRJX2S_ARGS);

        Public prjs2x As IntPtr
        ' Pointer to a function that transforms native (phi, 
        ' theta) coordinates to projection-specific (x, y) 
        ' coordinates, with the signature,
        ' int (*prjs2x)(PRJS2X_ARGS);

    End Structure

    ''' <summary>
    ''' This struct is embedded by value in wcsprm, after cel. Its size therefore fixes where err
    ''' and every m_ member of wcsprm fall.
    ''' </summary>
    Public Structure spcprm
        ' These items, when relevant, are to be provided by
        ' the user.The remainder are provided for id you use
        ' (e.g. for spectral coordinate translation algorithms),
        ' and are maintained by the spc routines.
        Public flag As Integer
        ''' <summary>
        ''' This is 8 one-byte characters inline, which leaves room for the type and a terminating
        ''' null.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=8)>
        Public type() As Char
        '< Four-character spectral axis type, e.g. 'WAVE'. 
        '  Must be in upper case.
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=4)>
        Public code() As Char
        ' Three-character algorithm code, e.g. 'F2W'

        ' Coordinate value and rest frequency (frequency) or 
        ' rest wavelength (wavelength) along the spectral axis.
        Public crval As Double
        ' Rest frequency (Hz) for frequency, wavelength conversions.
        Public restfrq As Double
        ' Rest wavelength (m) for frequency, wavelength conversions.
        Public restwav As Double

        ''' <summary>
        ''' Seven doubles are held inline. The redshift formulas below read only pv[2] and pv[3].
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=7)>
        Public pv() As Double
        ' Interstellar radial velocity (m/s) and, if axis type 
        ' is 'VELO-HEL' or 'FELO-HEL', the heliocentric velocity, 
        ' from which the redshift will be calculated, and the 
        ' observer speed with respect to the rest frame. In the 
        ' latter case the redshift is given by
        ' z = (restfrq/nu)*(1+(pv[2]+pv[3])/c)/(1-pv[3]/c) - 1,
        ' but since the value of pv[3] (always in the rest frame) 
        ' is generally ill-determined it is often put to zero, in 
        ' which case the redshift comes directly from Doppler's 
        ' formula,
        ' z = (restfrq/nu)*(1+pv[2]/c) - 1,

        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=6)>
        Public w() As Double
        ' Intermediate values that are calculated by spcset() 
        ' and held for the benefit of the non-linear spectral 
        ' coordinate solver spcx2s(), depending on the 'type' 
        ' of the spectral axis. They may be freely used by both
        ' spcspeX() and spcXspe().
        ' To avoid unnecessary recomputation, spcspe() can see 
        ' if this has already been set up based on the value of 
        ' pv.

        Public isGrism As Integer
        ' Zero if no grism is being used, non-zero otherwise.
        Public padding1 As Integer
        ''' <summary>
        ''' Pointer-sized like err in celprm and prjprm, so this offset also depends on process
        ''' bitness.
        ''' </summary>
        Public err As IntPtr
        ''' <summary>
        ''' This padding only holds the following function pointers at their native offsets.
        ''' </summary>
        Public padding2 As IntPtr
        '   C pointers to functions that transform world coordinates to 
        '   spectral coordinates in Prequel, Sequel and Sequel-to-Prequel 
        '   order, and Prequel to Sequel order respectively: idem spcx2s(), 
        '   spcs2x() and spcxx().
        '   int (*spcx2s)(SPCX2S_ARGS);
        Public spxX2P As IntPtr
        '   int (*spcs2x)(SPCS2X_ARGS);
        Public spxP2S As IntPtr
        '   void (*spcxx)(XXX_ARGS);
        Public spxS2P As IntPtr
        ''' <summary>
        ''' The four function-pointer members are opaque addresses. They are never called from
        ''' managed code here.
        ''' </summary>
        Public spxP2X As IntPtr
    End Structure


    ''' <summary>
    ''' This is the only structure here with an explicit StructLayout. Under CharSet.Ansi each Char
    ''' in a ByValArray marshals as one byte, so a SizeConst of 72 occupies the same 72 bytes as a C
    ''' char[72].
    ''' </summary>
    <StructLayoutAttribute(LayoutKind.Sequential, CharSet:=CharSet.Ansi)>
    Public Structure wcsprm

        ' Parameters used by wcsset() and its internal routines
        ' ------------------------------------------------------
        Public flag As Integer

        '== Parameters only needed by wcslib ==

        ' Dimension of arrays.
        ' -------------------
        Public naxis As Integer

        ''' <summary>
        ''' Each of these addresses a native array with one entry per axis, up to naxis. cunit and
        ''' ctypes hold one fixed-length string per axis.
        ''' </summary>
        Public crpix As IntPtr
        Public pc As IntPtr
        Public cdelt As IntPtr
        Public crval As IntPtr
        Public cunit As IntPtr
        Public ctypes As IntPtr

        Public lonpole As Double
        Public latpole As Double
        Public restfrq As Double
        Public restwav As Double

        ''' <summary>
        ''' npvmax is the capacity of the array at pv and npv is how many entries are in use, so npv
        ''' must not exceed npvmax.
        ''' </summary>
        Public npv As Integer
        Public npvmax As Integer
        Public pv As IntPtr

        ''' <summary>
        ''' nps, npsmax and ps follow the same count-and-capacity rule as npv, npvmax and pv.
        ''' </summary>
        Public nps As Integer
        Public npsmax As Integer
        Public ps As IntPtr

        Public cd As IntPtr
        Public crota As IntPtr

        Public altlin As Integer
        Public velref As Integer
        ''' <summary>
        ''' This is 4 one-byte characters inline, matching the native alternate-description field.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=4)>
        Public alt() As Char

        ' Image array structure information, including coordinate lookup tables.
        ' ----------------------------------------------------------------------
        Public colnum As Integer
        Public colax As IntPtr
        Public cname As IntPtr
        Public crder As IntPtr
        Public csyer As IntPtr
        Public czphs As IntPtr
        Public cperi As IntPtr

        ' Auxiliary coordinate system information.
        ' -----------------------------------------
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=72)>
        Public wcsname() As Char

        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=72)>
        Public timesys() As Char
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=72)>
        Public trefpos() As Char
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=72)>
        Public trefdir() As Char
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=72)>
        Public plephem() As Char

        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=72)>
        Public timeunit() As Char
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=72)>
        Public dateref() As Char
        ' Datum for time values.
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=2)>
        Public mjdref() As Double
        ''' <summary>
        ''' From here to velangl, fixed-size inline fields follow one another. A wrong SizeConst on
        ''' any of them misplaces every later field.
        ''' </summary>
        Public timeoffs As Double

        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=72)>
        Public dateobs() As Char

        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=72)>
        Public datebeg() As Char
        '  Parameters derived from the table above.
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=72)>
        Public dateavg() As Char
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=72)>
        Public dateend() As Char

        Public mjdobs As Double
        Public mjdbeg As Double
        Public mjdavg As Double
        Public mjdend As Double

        Public jepoch As Double
        Public bepoch As Double

        Public tstart As Double
        Public tstop As Double

        Public xposure As Double
        'Misc. duration (seconds).
        Public telapse As Double

        Public timsyer As Double
        Public timrder As Double
        Public timedel As Double
        Public timepixr As Double

        ''' <summary>
        ''' Exactly 6 doubles inline, matching the native array length.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=6)>
        Public obsgeo() As Double
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=72)>
        Public obsorbit() As Char

        ' Celestial reference frame parameters:
        ' ------------------------------------
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=72)>
        Public radesys() As Char

        Public equinox As Double

        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=72)>
        Public specsys() As Char
        '<non-standard name>
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=72)>
        Public ssysobs() As Char
        Public velosys As Double

        ' Source and auxiliary coordinate system parameters.
        ' --------------------------------------------------
        Public zsource As Double
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=72)>
        Public ssyssrc() As Char
        Public velangl As Double

        Public aux As IntPtr

        ' Lookup table information:
        Public ntab As Integer
        ' The number of separate lookup tables - i.e. the
        ' number of 'tab' axes. Available only through
        ' wcstab() and only to users of that function.
        Public nwtb As Integer
        Public tab As IntPtr
        Public wtb As IntPtr
        'Binary table coordinate extensions. The first two 
        ' elements are for internal use by the tabin()routine;
        ' the remainder are made available to wcstab().

        ' Parameters derived by wcsset().
        ' -------------------------------
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=8)>
        Public lngtyp() As Char
        <MarshalAs(UnmanagedType.ByValArray, sizeconst:=8)>
        Public lattyp() As Char
        ''' <summary>
        ''' These axis indices are derived by wcsset. They are only meaningful once wcsset has
        ''' returned 0.
        ''' </summary>
        Public lng As Integer
        Public lat As Integer
        Public spec As Integer
        Public cubeface As Integer

        Public types As IntPtr
        ' The axis types are determined from 'ctype[]. Available only through wcscompare() and the wcsvfree() 
        ' routine, and only to users of that function.

        ' Linear transformation parameters initialized by linset().
        ' --------------------------------------------------------
        Public lin As linprm
        ' Linear transformation parameters.

        ' Celestial transformation parameters initialized by celset().
        ' ------------------------------------------------------------
        Public cel As celprm
        ' Celestial transformation parameters.
        Public spc As spcprm
        ' Spectral transformation parameters.

        Public err As IntPtr

        '   The remainder are for internal use only.
        ' --------------------------------------------
        '   Application hints.
        Public m_flag As Integer
        ''' <summary>
        ''' The m_ members are native bookkeeping. They are mirrored here only so the struct reaches
        ''' its full native size.
        ''' </summary>
        Public m_naxis As Integer
        Public m_crpix As IntPtr
        Public m_pc As IntPtr
        Public m_cdelt As IntPtr
        Public m_crval As IntPtr
        Public m_cunit As IntPtr
        Public m_ctype As IntPtr
        Public m_pv As IntPtr
        Public m_ps As IntPtr
        Public m_cd As IntPtr
        Public m_crota As IntPtr
        Public m_colax As IntPtr
        Public m_cname As IntPtr
        Public m_crder As IntPtr
        Public m_csyer As IntPtr
        Public m_czphs As IntPtr
        Public m_cperi As IntPtr
        Public m_aux As IntPtr
        Public m_tab As IntPtr
        Public m_wtb As IntPtr
    End Structure

End Class
End Namespace
