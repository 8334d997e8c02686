Namespace My.Resources
    ''' <summary>
    ''' Strongly typed access to the CustCommon resources. Every property fetches one entry by its
    ''' key through a single shared ResourceManager. StronglyTypedResourceBuilder produces this
    ''' class from the resource file, so entries are added or renamed there and this file is
    ''' regenerated. Hand edits here are replaced on the next regeneration. DebuggerNonUserCode
    ''' makes the debugger step over these members.
    ''' </summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "16.0.0.0"),
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Friend Class CustCommon
        Inherits Global.System.Object

        ''' <summary>
        ''' Created on first use and kept for the life of the application domain. Every property
        ''' goes through it.
        ''' </summary>
        Private Shared resourceMan As Global.System.Resources.ResourceManager

        ''' <summary>
        ''' Stays Nothing until Culture is set. While it is Nothing, each lookup follows the calling
        ''' thread's CurrentUICulture, so two threads can get different languages from the same
        ''' property.
        ''' </summary>
        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        ''' <summary>
        ''' Only shared members are used, so nothing calls the constructor. The suppression stops
        ''' the analyzer from reporting it as uncalled code.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
        Friend Sub New()
            ' Object's constructor is the only base work done. The class declares no instance
            ' fields, so an instance built here holds no state of its own; the two fields it could
            ' reach are Shared and are used without any instance.
            MyBase.New()
        End Sub

        '''<summary>
        '''   Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                ' No lock is taken. Two threads arriving together may each build a manager. The
                ' later assignment wins, and both managers read the same embedded resources.
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    ' The base name must equal the name of the embedded resources file in this
                    ' assembly. It is unrelated to the My.Resources namespace above. The
                    ' constructor does not check that the resources exist. A wrong name shows up
                    ' only at the first lookup, as a MissingManifestResourceException.
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("CustCommon.CustCommon", GetType(CustCommon).Assembly)
                    ' The field is set only after the constructor returns. If construction throws,
                    ' the field stays Nothing and the next access tries again.
                    resourceMan = temp
                End If
                ' The manager holds no culture of its own, so one instance serves every language;
                ' the culture is chosen per call.
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''   Overrides the current thread's CurrentUICulture property for all
        '''   resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                ' Nothing means no override. Lookups then use the CurrentUICulture of the calling
                ' thread.
                Return resourceCulture
            End Get
            Set
                ' This is shared state. The value applies to every later lookup through this class
                ' on all threads, not only the caller's. Setting it back to Nothing restores the
                ' per-thread behaviour.
                resourceCulture = value
            End Set
        End Property

        ''' <summary>
        ''' Every string property below follows this pattern. The key literal picks the entry, not
        ''' the property name. It must match the resource file exactly, because lookups are
        ''' case-sensitive. A key missing from the chosen culture falls back through its parent
        ''' cultures to the neutral resources. If the neutral resources lack it too, Nothing is
        ''' returned rather than an exception.
        ''' </summary>
        Friend Shared ReadOnly Property AhDebitCreditsCounts() As String
            Get
                ' resourceCulture is read on each call, so a Culture change made after the manager
                ' was created still applies. If the entry under this key is not a string,
                ' GetString throws InvalidOperationException.
                Return ResourceManager.GetString("AhDebitCreditsCounts", resourceCulture)
            End Get
        End Property

        ''' <summary>
        ''' Friend confines this property, like the rest of the class, to the assembly that embeds
        ''' these resources. Code in another assembly cannot call it and would need its own accessor
        ''' over the same manager.
        ''' </summary>
        Friend Shared ReadOnly Property AhMissingAccount() As String
            Get
                ' The key is a literal fixed at build time. Renaming the property leaves
                ' "AhMissingAccount" unchanged. Renaming the entry in the resource file without
                ' regenerating leaves this literal naming an entry that is gone, which shows up as
                ' Nothing at run time rather than as a build error.
                Return ResourceManager.GetString("AhMissingAccount", resourceCulture)
            End Get
        End Property

        ''' <summary>
        ''' ReadOnly with no setter, so callers cannot replace the text at run time through this
        ''' class; new wording goes into the neutral resource file or into a culture's translation.
        ''' </summary>
        Friend Shared ReadOnly Property AhSumMismatch() As String
            Get
                ' Worked lookup: with resourceCulture Nothing and the thread's CurrentUICulture at
                ' fr-CA, the manager tries fr-CA, then fr, then the neutral resources in this
                ' assembly, and returns the first "AhSumMismatch" entry it meets. If fr holds the
                ' entry and fr-CA does not, a fr-CA thread gets the fr text.
                Return ResourceManager.GetString("AhSumMismatch", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property AhValidDate() As String
            Get
                ' GetString follows CurrentUICulture, which picks only the language. A date that a
                ' caller formats beside this text takes its layout from CurrentCulture, which can
                ' be set apart from CurrentUICulture, so the wording and the date layout may come
                ' from two cultures.
                Return ResourceManager.GetString("AhValidDate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Balance() As String
            Get
                ' The manager keeps each culture's resource set once it is loaded. The first
                ' lookup under a new culture pays for probing and loading that culture's satellite
                ' assembly; later reads of "Balance" or any other key under the same culture are
                ' served from memory.
                Return ResourceManager.GetString("Balance", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Cash() As String
            Get
                ' A culture with no satellite assembly is not an error here; the lookup of "Cash"
                ' moves on to the parent culture and finally to the neutral resources.
                Return ResourceManager.GetString("Cash", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Check() As String
            Get
                ' Each access repeats the lookup. Code that builds one message from several reads
                ' can take the text into a local first; otherwise a Culture change made by another
                ' thread between two reads can mix languages within that message.
                Return ResourceManager.GetString("Check", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Claim() As String
            Get
                ' An entry that exists but is empty comes back as an empty string, not Nothing, so
                ' String.IsNullOrEmpty on the result covers both the empty and the missing case.
                Return ResourceManager.GetString("Claim", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ComponentCode() As String
            Get
                ' Strings are immutable, so a caller cannot alter the text returned here and have
                ' later reads of "ComponentCode" see the change.
                Return ResourceManager.GetString("ComponentCode", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DeptRecv() As String
            Get
                ' VB's & operator treats Nothing as an empty string, so joining the result of a
                ' missing "DeptRecv" entry into a message gives text with a gap rather than an
                ' exception.
                Return ResourceManager.GetString("DeptRecv", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property DeptSend() As String
            Get
                ' A Nothing result passed as the format argument of String.Format raises
                ' ArgumentNullException, so an entry missing from the neutral resources can
                ' surface as an error in the caller, away from this lookup.
                Return ResourceManager.GetString("DeptSend", resourceCulture)
            End Get
        End Property

        ''' <summary>
        ''' One of the two arrow images. Returns Nothing when the key is missing.
        ''' </summary>
        Friend Shared ReadOnly Property Down_Image() As System.Drawing.Bitmap
            Get
                ' GetObject is used because the entry is not a string. GetString would throw for
                ' it.
                Dim obj As Object = ResourceManager.GetObject("Down_Image", resourceCulture)
                ' CType passes Nothing through unchanged. An entry of another type raises
                ' InvalidCastException here, not at the caller.
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        ''' <summary>
        ''' GetString hands back the stored text as it is, with no trimming and no placeholder
        ''' substitution; any splitting or formatting of the "Headers" text is left to the code that
        ''' reads it.
        ''' </summary>
        Friend Shared ReadOnly Property Headers() As String
            Get
                Return ResourceManager.GetString("Headers", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InProcRecv() As String
            Get
                ' Entries are read from resources embedded in the assembly at build time. Editing
                ' the resource file after a build has no effect on what "InProcRecv" returns until
                ' the project is rebuilt.
                Return ResourceManager.GetString("InProcRecv", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property InProcSent() As String
            Get
                ' Setting Culture to CultureInfo.InvariantCulture sends this lookup, and the
                ' others, straight to the neutral resources and skips the satellite assemblies.
                Return ResourceManager.GetString("InProcSent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Manufac() As String
            Get
                ' Text already returned does not change when Culture changes later; only reads
                ' made after the change see the other language.
                Return ResourceManager.GetString("Manufac", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ManufacUsed() As String
            Get
                ' "ManufacUsed" begins with the same letters as "Manufac" and "ManufacWaste", but
                ' keys are matched only as whole strings, so each of the three is found or missing
                ' on its own.
                Return ResourceManager.GetString("ManufacUsed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property ManufacWaste() As String
            Get
                ' Satellite assemblies are probed in subfolders named after the culture beside the
                ' main assembly, such as a de folder for German text; the neutral "ManufacWaste"
                ' text sits in the main assembly itself.
                Return ResourceManager.GetString("ManufacWaste", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property PartnerRecv() As String
            Get
                ' Nothing is a possible result for each string property here, so code that calls
                ' members on the text, such as Trim or Length, throws NullReferenceException when
                ' "PartnerRecv" is absent from the whole fallback chain.
                Return ResourceManager.GetString("PartnerRecv", resourceCulture)
            End Get
        End Property

        ''' <summary>
        ''' Phase1, Phase2 and Phase3 are separate keys, and each falls back on its own. A
        ''' translation that lacks one of them can show that phase in the neutral language beside
        ''' translated ones.
        ''' </summary>
        Friend Shared ReadOnly Property Phase1() As String
            Get
                ' The digit is part of the key text and not an index. No collection of phases
                ' exists here, so a further phase needs its own entry in the resource file and a
                ' regenerated property.
                Return ResourceManager.GetString("Phase1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Phase2() As String
            Get
                Return ResourceManager.GetString("Phase2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Phase3() As String
            Get
                Return ResourceManager.GetString("Phase3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property POS() As String
            Get
                ' The manager's IgnoreCase setting is left at its default of False. Setting it to
                ' True on the shared manager would let "POS" match entry names of other casing,
                ' and it would do so for all the properties in this class at once.
                Return ResourceManager.GetString("POS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Receipt() As String
            Get
                ' The property adds nothing beyond the key and the culture. Calling
                ' ResourceManager.GetString("Receipt", Culture) directly gives the same result,
                ' which is also how code can reach an entry that has no property here.
                Return ResourceManager.GetString("Receipt", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Reprocess() As String
            Get
                ' Adding a translation needs no change to this class. The neutral resource file
                ' fixes the set of keys and properties; a satellite assembly only supplies other
                ' values for the same keys.
                Return ResourceManager.GetString("Reprocess", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Sales() As String
            Get
                ' Worked mixed case: if a de satellite holds "Sales" but the neutral resources do
                ' not, threads whose culture chain passes through de get text, while other threads
                ' get Nothing, because the neutral resources are the last step of each chain.
                Return ResourceManager.GetString("Sales", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Scrap() As String
            Get
                ' "Scrap" and "strScrap" further down are unrelated entries despite the shared
                ' word; each has its own text and its own fallback, and strScrap2 is a third
                ' separate key.
                Return ResourceManager.GetString("Scrap", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property SFTPASS() As String
            Get
                Return ResourceManager.GetString("SFTPASS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property Ship() As String
            Get
                ' While resourceCulture is Nothing, a new thread's CurrentUICulture starts from
                ' CultureInfo.DefaultThreadCurrentUICulture if that has been set, and otherwise
                ' from the user's UI language, so the text of "Ship" can differ between machines
                ' with no change to the code.
                Return ResourceManager.GetString("Ship", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strActive() As String
            Get
                ' The "str" prefix that starts here is just part of each key's text and means
                ' nothing to the manager; "strActive" and an entry named "Active" would be two
                ' separate keys.
                Return ResourceManager.GetString("strActive", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strAdjustmentQty() As String
            Get
                ' In each member of this class the property name equals its key literal, so
                ' searching the resource file for a property's name finds its entry.
                Return ResourceManager.GetString("strAdjustmentQty", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strAdjustmentTime() As String
            Get
                ' Renaming an entry in the resource file and regenerating also renames its
                ' property, so each caller of the old name stops compiling and can be found that
                ' way.
                Return ResourceManager.GetString("strAdjustmentTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strAnd() As String
            Get
                ' No spaces are added around the returned text; any spacing between this entry and
                ' neighbouring words comes from the stored value or from the caller.
                Return ResourceManager.GetString("strAnd", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strApplicabilityFormula() As String
            Get
                ' Worked lookup with Culture set to pt-BR: the manager tries pt-BR, then pt, then
                ' the neutral resources, whatever the calling thread's own UI culture is.
                Return ResourceManager.GetString("strApplicabilityFormula", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strAppr() As String
            Get
                ' Removing an entry from the resource file and regenerating removes its property,
                ' so callers fail to compile instead of receiving Nothing at run time.
                Return ResourceManager.GetString("strAppr", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strApprInCond() As String
            Get
                ' A key that exists only in a satellite and not in the neutral resource file gets
                ' no property in this class; such an entry is reachable only through
                ' ResourceManager directly.
                Return ResourceManager.GetString("strApprInCond", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strApprInCond2() As String
            Get
                ' "strApprInCond2" is found by its full name only. The manager does no prefix or
                ' stem matching, so when it is missing it does not fall back to "strApprInCond"
                ' but to the same key in the parent culture.
                Return ResourceManager.GetString("strApprInCond2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strApproved() As String
            Get
                ' Two keys may hold identical text; nothing here merges them, and each is
                ' translated and looked up on its own.
                Return ResourceManager.GetString("strApproved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strAssembly() As String
            Get
                ' "strAssembly" is only a name in the resource table; it has no link to
                ' GetType(CustCommon).Assembly, which the manager uses to locate the resources.
                Return ResourceManager.GetString("strAssembly", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strAuxilMaterial() As String
            Get
                ' Translations can be longer or shorter than the neutral text, and nothing in this
                ' class limits or checks the length of what it returns.
                Return ResourceManager.GetString("strAuxilMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strBalMfg() As String
            Get
                ' No property touches resourceMan directly; each goes through the ResourceManager
                ' getter, so whichever property is read first in a run is the one that creates the
                ' manager.
                Return ResourceManager.GetString("strBalMfg", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strBG() As String
            Get
                Return ResourceManager.GetString("strBG", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strBlank() As String
            Get
                Return ResourceManager.GetString("strBlank", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strCanNotEnterAttr() As String
            Get
                Return ResourceManager.GetString("strCanNotEnterAttr", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strCanNotOpenFile() As String
            Get
                ' "strCanNotOpenFile" and "strCouldNotOpenFile" further down are separate entries
                ' with separate translations; changing the wording of one leaves the other as it
                ' is.
                Return ResourceManager.GetString("strCanNotOpenFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strCanNotSaveFile() As String
            Get
                ' If the stored text carries composite-format placeholders such as {0}, they stay
                ' in the returned string; this property fills none of them, and the caller's
                ' String.Format must supply the arguments.
                Return ResourceManager.GetString("strCanNotSaveFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strCanNotSaveLarge() As String
            Get
                ' Worked lookup for es-MX with Culture Nothing: es-MX, then es, then neutral. A
                ' satellite for es alone therefore serves es-MX, es-ES and any other es culture
                ' without a satellite of its own.
                Return ResourceManager.GetString("strCanNotSaveLarge", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strCloneFormula() As String
            Get
                ' Only the chain of the requested culture is loaded; reading "strCloneFormula"
                ' under fr does not load the de satellite or any other unrelated one.
                Return ResourceManager.GetString("strCloneFormula", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strClosed() As String
            Get
                ' The returned text depends on the culture, so comparing it with stored data or
                ' user input matches only under the culture that produced that data.
                Return ResourceManager.GetString("strClosed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strClosedLot() As String
            Get
                ' Setting Culture to a neutral culture such as de gives a two-step chain: de, then
                ' the neutral resources.
                Return ResourceManager.GetString("strClosedLot", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strClsUsr() As String
            Get
                ' Assigning Thread.CurrentThread.CurrentUICulture changes the lookups of that
                ' thread only, and only while resourceCulture is Nothing; other threads keep their
                ' own culture.
                Return ResourceManager.GetString("strClsUsr", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strClsUsr2() As String
            Get
                Return ResourceManager.GetString("strClsUsr2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strComp() As String
            Get
                ' EditorBrowsable Advanced is applied only to ResourceManager and Culture; this
                ' and the other entry properties show normally in editor completion lists.
                Return ResourceManager.GetString("strComp", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strCompatibilityBetween() As String
            Get
                Return ResourceManager.GetString("strCompatibilityBetween", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strCompExist() As String
            Get
                Return ResourceManager.GetString("strCompExist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strCompID() As String
            Get
                Return ResourceManager.GetString("strCompID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strConf() As String
            Get
                Return ResourceManager.GetString("strConf", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strControlFormula() As String
            Get
                ' No call order is needed among these properties. Apart from the shared manager
                ' and culture, each read is independent, so reading "strControlFormula" first or
                ' last gives the same text.
                Return ResourceManager.GetString("strControlFormula", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strCouldNotOpenFile() As String
            Get
                Return ResourceManager.GetString("strCouldNotOpenFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strDate() As String
            Get
                ' Evaluating this getter in a debugger watch performs the same lookup; apart from
                ' creating the manager on first use and the manager loading a culture, it changes
                ' no state.
                Return ResourceManager.GetString("strDate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strDelFormula() As String
            Get
                ' Culture is shared across the application domain, so a test that sets it to fix
                ' the language of "strDelFormula" leaves it set for later tests until it is put
                ' back to Nothing, and tests that set it interfere when run in parallel.
                Return ResourceManager.GetString("strDelFormula", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strDelMsg() As String
            Get
                Return ResourceManager.GetString("strDelMsg", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strDesc() As String
            Get
                ' The manager looks for "CustCommon.CustCommon" in the assembly that contains this
                ' class, so moving this class into another project without its resource file
                ' leaves the base name unresolved, and lookups then throw
                ' MissingManifestResourceException.
                Return ResourceManager.GetString("strDesc", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strDetailClass() As String
            Get
                Return ResourceManager.GetString("strDetailClass", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strDirNotExistUnavailable() As String
            Get
                Return ResourceManager.GetString("strDirNotExistUnavailable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strDocNotExists() As String
            Get
                Return ResourceManager.GetString("strDocNotExists", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strDoNotAppr() As String
            Get
                ' Once Culture is set, for example to de-DE, the thread's CurrentUICulture is
                ' ignored for these lookups; a thread running under fr-FR still gets the de-DE
                ' chain for "strDoNotAppr".
                Return ResourceManager.GetString("strDoNotAppr", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strEditFormula() As String
            Get
                Return ResourceManager.GetString("strEditFormula", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strEnterFunctionValue() As String
            Get
                Return ResourceManager.GetString("strEnterFunctionValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strFileNotExist() As String
            Get
                Return ResourceManager.GetString("strFileNotExist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strFileNotExistUnavailable() As String
            Get
                Return ResourceManager.GetString("strFileNotExistUnavailable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strFilterFormula() As String
            Get
                Return ResourceManager.GetString("strFilterFormula", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strFilterFormulaChoice() As String
            Get
                Return ResourceManager.GetString("strFilterFormulaChoice", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strFolder() As String
            Get
                Return ResourceManager.GetString("strFolder", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strFor() As String
            Get
                Return ResourceManager.GetString("strFor", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strForComponent() As String
            Get
                Return ResourceManager.GetString("strForComponent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strFormualApplicability() As String
            Get
                ' "strFormualApplicability" and "strApplicabilityFormula" above are unrelated
                ' entries; the manager compares whole keys and pays no attention to the words
                ' inside them.
                Return ResourceManager.GetString("strFormualApplicability", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strFormualPriceList() As String
            Get
                Return ResourceManager.GetString("strFormualPriceList", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strFormula() As String
            Get
                ' resourceCulture is read once per call; if another thread sets Culture at the
                ' same moment, this read gets either the old or the new value.
                Return ResourceManager.GetString("strFormula", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strFormulaAttrValue() As String
            Get
                Return ResourceManager.GetString("strFormulaAttrValue", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strFormulaInUse() As String
            Get
                ' A found key stops the search: if a satellite holds "strFormulaInUse" with an
                ' empty value, the empty string is returned and the neutral text is not used.
                Return ResourceManager.GetString("strFormulaInUse", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strFormulaUse() As String
            Get
                Return ResourceManager.GetString("strFormulaUse", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strForReceiving() As String
            Get
                Return ResourceManager.GetString("strForReceiving", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strFutureQC() As String
            Get
                ' The manager is created on first read rather than when the type is initialised,
                ' so this property can be read from another type's shared initializer without
                ' depending on the order in which types are initialised.
                Return ResourceManager.GetString("strFutureQC", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strGauge() As String
            Get
                Return ResourceManager.GetString("strGauge", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strGauge2() As String
            Get
                Return ResourceManager.GetString("strGauge2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strGaugeExist() As String
            Get
                ' In VB, comparing the result with = "" is True both for Nothing and for an empty
                ' string, whereas Is Nothing is True only when "strGaugeExist" was not found at
                ' all.
                Return ResourceManager.GetString("strGaugeExist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strGaugeUD() As String
            Get
                ' Nothing here means the neutral resources lack "strGaugeUD" as well, since each
                ' culture chain ends at the neutral resources.
                Return ResourceManager.GetString("strGaugeUD", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strHU() As String
            Get
                Return ResourceManager.GetString("strHU", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strIn() As String
            Get
                Return ResourceManager.GetString("strIn", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strIncopatFormula() As String
            Get
                Return ResourceManager.GetString("strIncopatFormula", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strInDept() As String
            Get
                ' VB's Len returns 0 for Nothing, while the Length property throws on it, so the
                ' two give different outcomes when "strInDept" is missing.
                Return ResourceManager.GetString("strInDept", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strInRoute() As String
            Get
                Return ResourceManager.GetString("strInRoute", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strInstr() As String
            Get
                ' A caller can supply its own text for a missing entry with
                ' If(CustCommon.strInstr, ...), since the If operator with two arguments takes the
                ' second only when the first is Nothing.
                Return ResourceManager.GetString("strInstr", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strInstrExist() As String
            Get
                Return ResourceManager.GetString("strInstrExist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strInstrID() As String
            Get
                Return ResourceManager.GetString("strInstrID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strInstrument() As String
            Get
                Return ResourceManager.GetString("strInstrument", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strInstrument1() As String
            Get
                Return ResourceManager.GetString("strInstrument1", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strInvaildAltMatl() As String
            Get
                Return ResourceManager.GetString("strInvaildAltMatl", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strIsMoved() As String
            Get
                ' The string-type check applies to whichever entry the chain finds, so a satellite
                ' that stores a non-string value under "strIsMoved" makes GetString throw only for
                ' threads in that culture.
                Return ResourceManager.GetString("strIsMoved", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strIsMoved2() As String
            Get
                Return ResourceManager.GetString("strIsMoved2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strIsReady() As String
            Get
                Return ResourceManager.GetString("strIsReady", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strLIT() As String
            Get
                Return ResourceManager.GetString("strLIT", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strMachineExist() As String
            Get
                Return ResourceManager.GetString("strMachineExist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strManufOper() As String
            Get
                ' A missing key is not logged or reported anywhere in this class; a Nothing result
                ' from "strManufOper" is the only sign of it.
                Return ResourceManager.GetString("strManufOper", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strMaterial() As String
            Get
                Return ResourceManager.GetString("strMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strMatl() As String
            Get
                ' The value is read at run time and is not a compile-time constant, so it cannot
                ' initialise a Const, serve as an attribute argument or be an optional parameter's
                ' default.
                Return ResourceManager.GetString("strMatl", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strMatl2() As String
            Get
                Return ResourceManager.GetString("strMatl2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strMatlExist() As String
            Get
                ' A satellite is found by name: for German it is the main assembly's name with
                ' .resources.dll in a de subfolder, and it must hold a resource named
                ' CustCommon.CustCommon.de.resources for "strMatlExist" to be translated.
                Return ResourceManager.GetString("strMatlExist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strMatlID() As String
            Get
                Return ResourceManager.GetString("strMatlID", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strMeasurementInstrument() As String
            Get
                ' "strMeasurementInstrument", "strInstrument", "strInstrument1" and "strInstr" are
                ' four separate entries; the manager matches none of them through shared letters
                ' or words.
                Return ResourceManager.GetString("strMeasurementInstrument", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strMessage() As String
            Get
                Return ResourceManager.GetString("strMessage", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strMisc() As String
            Get
                ' Comparisons of this text with = follow the file's Option Compare setting, Binary
                ' by default, so case matters unless Option Compare Text is in force.
                Return ResourceManager.GetString("strMisc", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strMoreThanOnce() As String
            Get
                Return ResourceManager.GetString("strMoreThanOnce", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strName() As String
            Get
                ' Passing this property to a ByRef parameter hands over a temporary copy;
                ' assignments the callee makes to it are discarded, as the property has no setter.
                Return ResourceManager.GetString("strName", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strNewFormualCreate() As String
            Get
                Return ResourceManager.GetString("strNewFormualCreate", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strNL() As String
            Get
                Return ResourceManager.GetString("strNL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strNoRightsDoc() As String
            Get
                ' If this text is passed as an exception message and the entry is missing, the
                ' exception gets Nothing as its message and its Message property falls back to the
                ' framework's default wording.
                Return ResourceManager.GetString("strNoRightsDoc", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strNormrRazhod() As String
            Get
                Return ResourceManager.GetString("strNormrRazhod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strNormTime() As String
            Get
                Return ResourceManager.GetString("strNormTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strNotEnough() As String
            Get
                ' StringBuilder.Append with a Nothing string appends nothing, so a missing
                ' "strNotEnough" entry disappears from a built message without an error.
                Return ResourceManager.GetString("strNotEnough", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strNotSavedFile() As String
            Get
                Return ResourceManager.GetString("strNotSavedFile", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strNumber() As String
            Get
                Return ResourceManager.GetString("strNumber", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strObjectUseFormula() As String
            Get
                ' An interpolated string renders a Nothing value as empty text, so a missing
                ' "strObjectUseFormula" entry yields a message with a hole rather than an
                ' exception.
                Return ResourceManager.GetString("strObjectUseFormula", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strOper() As String
            Get
                Return ResourceManager.GetString("strOper", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strOperation() As String
            Get
                Return ResourceManager.GetString("strOperation", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strOperPrehod() As String
            Get
                Return ResourceManager.GetString("strOperPrehod", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strOperTime() As String
            Get
                Return ResourceManager.GetString("strOperTime", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strPcs() As String
            Get
                Return ResourceManager.GetString("strPcs", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strPL() As String
            Get
                Return ResourceManager.GetString("strPL", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strPriceFormula() As String
            Get
                Return ResourceManager.GetString("strPriceFormula", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strPriceGroup() As String
            Get
                Return ResourceManager.GetString("strPriceGroup", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strPriceOf() As String
            Get
                Return ResourceManager.GetString("strPriceOf", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strPrimaryMateial() As String
            Get
                Return ResourceManager.GetString("strPrimaryMateial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strPriority() As String
            Get
                Return ResourceManager.GetString("strPriority", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strProd() As String
            Get
                Return ResourceManager.GetString("strProd", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strQtyForComp() As String
            Get
                Return ResourceManager.GetString("strQtyForComp", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strQuantityTo() As String
            Get
                Return ResourceManager.GetString("strQuantityTo", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strReady() As String
            Get
                Return ResourceManager.GetString("strReady", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strRejected() As String
            Get
                Return ResourceManager.GetString("strRejected", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strRejected2() As String
            Get
                Return ResourceManager.GetString("strRejected2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strRepairUsed() As String
            Get
                Return ResourceManager.GetString("strRepairUsed", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strRoute() As String
            Get
                Return ResourceManager.GetString("strRoute", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strRUS() As String
            Get
                Return ResourceManager.GetString("strRUS", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strSaveChanges() As String
            Get
                Return ResourceManager.GetString("strSaveChanges", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strScrap() As String
            Get
                Return ResourceManager.GetString("strScrap", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strScrap2() As String
            Get
                Return ResourceManager.GetString("strScrap2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strSender() As String
            Get
                Return ResourceManager.GetString("strSender", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strSentToScarp() As String
            Get
                Return ResourceManager.GetString("strSentToScarp", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strSerice() As String
            Get
                Return ResourceManager.GetString("strSerice", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strSK() As String
            Get
                ' ResourceManager.ReleaseAllResources on the shared manager drops its loaded
                ' resource sets; the next read of "strSK" or any other key loads its culture
                ' again.
                Return ResourceManager.GetString("strSK", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strSpecifiWeight() As String
            Get
                Return ResourceManager.GetString("strSpecifiWeight", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strStarted() As String
            Get
                Return ResourceManager.GetString("strStarted", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strSumultaneousOper() As String
            Get
                Return ResourceManager.GetString("strSumultaneousOper", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strSupplier() As String
            Get
                ' Passing a culture to GetString does not change the calling thread's
                ' CurrentUICulture; the override lives only in resourceCulture and applies to
                ' these lookups.
                Return ResourceManager.GetString("strSupplier", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strSupplWH() As String
            Get
                Return ResourceManager.GetString("strSupplWH", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strTermFormula() As String
            Get
                Return ResourceManager.GetString("strTermFormula", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strTooManyRes() As String
            Get
                ' A translation may use a different number of placeholders from the neutral text;
                ' if it holds {1} while the caller passes one argument, String.Format throws
                ' FormatException only under that culture.
                Return ResourceManager.GetString("strTooManyRes", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strToOper() As String
            Get
                Return ResourceManager.GetString("strToOper", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strUKR() As String
            Get
                Return ResourceManager.GetString("strUKR", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strUnbalancedParanteses() As String
            Get
                Return ResourceManager.GetString("strUnbalancedParanteses", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strUnknownTable() As String
            Get
                ' Nothing in this getter catches exceptions, so a MissingManifestResourceException
                ' or InvalidOperationException from GetString passes straight to the caller.
                Return ResourceManager.GetString("strUnknownTable", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strViewComponent() As String
            Get
                Return ResourceManager.GetString("strViewComponent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strViewInstrument() As String
            Get
                Return ResourceManager.GetString("strViewInstrument", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strViewMaterial() As String
            Get
                Return ResourceManager.GetString("strViewMaterial", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strViewMeasurment() As String
            Get
                Return ResourceManager.GetString("strViewMeasurment", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strViewService() As String
            Get
                Return ResourceManager.GetString("strViewService", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strWaitingAppr() As String
            Get
                ' Text stored in a long-lived field keeps the language it had when read; it does
                ' not follow a later change of Culture or of the thread's UI culture.
                Return ResourceManager.GetString("strWaitingAppr", resourceCulture)
            End Get
        End Property

        ''' <summary>
        ''' Numbered variants such as this one are independent keys, not formats of strWaitingAppr.
        ''' Translating one does not supply the other.
        ''' </summary>
        Friend Shared ReadOnly Property strWaitingAppr2() As String
            Get
                Return ResourceManager.GetString("strWaitingAppr2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strWaitingAppr3() As String
            Get
                Return ResourceManager.GetString("strWaitingAppr3", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strWorkUnitExist() As String
            Get
                Return ResourceManager.GetString("strWorkUnitExist", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strWrongUsePass() As String
            Get
                Return ResourceManager.GetString("strWrongUsePass", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property strZeroRes() As String
            Get
                Return ResourceManager.GetString("strZeroRes", resourceCulture)
            End Get
        End Property

        ''' <summary>
        ''' Counterpart of Down_Image, with the same lookup, Nothing and cast rules.
        ''' </summary>
        Friend Shared ReadOnly Property Up_Image() As System.Drawing.Bitmap
            Get
                ' Images follow the same culture chain as strings, so a satellite holding its own
                ' "Up_Image" supplies a different picture for that culture, and setting Culture
                ' changes the image as well as the text.
                Dim obj As Object = ResourceManager.GetObject("Up_Image", resourceCulture)
                ' Returning Bitmap rather than Object lets callers assign the result to an
                ' Image-typed property without a cast, since Bitmap derives from Image; the Bitmap
                ' return type also means the project must reference System.Drawing for this class
                ' to compile.
                Return CType(obj, System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property WHRecv() As String
            Get
                Return ResourceManager.GetString("WHRecv", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WHRecv2() As String
            Get
                Return ResourceManager.GetString("WHRecv2", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WHRequest() As String
            Get
                ' Reading this property does not change what the neighbouring WH entries return;
                ' no property here writes to resourceCulture or to the manager, and only the
                ' Culture setter changes the culture.
                Return ResourceManager.GetString("WHRequest", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WHSent() As String
            Get
                Return ResourceManager.GetString("WHSent", resourceCulture)
            End Get
        End Property

        Friend Shared ReadOnly Property WHSent2() As String
            Get
                Return ResourceManager.GetString("WHSent2", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
