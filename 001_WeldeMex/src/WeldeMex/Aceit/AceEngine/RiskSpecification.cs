/*
 * Wraps a native risk specification pointer, forwarding parameter, preset and CDF edits to Externs
 * and mirroring native parameters in an observable RiskParameter collection. Public mutators
 * change the native spec first, then patch or rebuild m_Params and raise PropertyChanged, usually
 * "SpecString" or "Parameters", so bound views refresh. Low and high bounds are handled as groups
 * of three kinds (percentile, relative PE, value), so related add, remove and value checks act on
 * the whole group. Most methods that touch m_Spec end with GC.KeepAlive(this) to keep the wrapper
 * reachable until the native call has returned.
 */
using System;
using System.Collections.ObjectModel;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.ComponentModel;

namespace WeldeMex.Aceit.AceEngine
{
  public partial class RiskSpecification : NotifyingNativeHandle, IOffSheetItem, IDisposable
  {
    /// <summary>
    /// These limits are copied from the native constants once, when the type is first initialized.
    /// </summary>
    public static double MAX_LOW_INTERP_PCT = Externs.TRS_MAX_LOW_INTERP_PCT;
    public static double MIN_HIGH_INTERP_PCT = Externs.TRS_MIN_HIGH_INTERP_PCT;  
    public static double MIN_WEIBULL_ALPHA = Externs.TRS_MIN_WEIBULL_ALPHA;
    public static double MAX_WEIBULL_ALPHA = Externs.TRS_MAX_WEIBULL_ALPHA;
    public static double MIN_WEIBULL_SCALE = Externs.TRS_MIN_WEIBULL_SCALE;
    public static double MAX_WEIBULL_SCALE = Externs.TRS_MAX_WEIBULL_SCALE;
    /// <summary>
    /// Numeric error codes fixed in managed code rather than read from Externs.
    /// </summary>
    public static int RISK_ERROR_INPUTS_IGNORED = 824;
    public static int RISK_ERROR_INPUTS_MISSING = 749;
    public static int RISK_ERROR_NO_DOF = 770;
    public static int RISK_ERROR_NO_PARAM_VALUE = 756;
    public static int RISK_ERROR_RISK_CDF_NO_REF = 838; 
    /// <summary>
    /// LOW_KINDS and HIGH_KINDS define the bound groups that IsLowKind, IsHighKind, HasValue and
    /// RemoveRelatedParameter test against; every kind must appear in at most one group.
    /// </summary>
    public static RiskParameter.KindOfEnum[] LOW_KINDS = new RiskParameter.KindOfEnum[] {RiskParameter.KindOfEnum.LowPercentile, RiskParameter.KindOfEnum.LowRelativePE, RiskParameter.KindOfEnum.LowValue};
    public static RiskParameter.KindOfEnum[] HIGH_KINDS = new RiskParameter.KindOfEnum[] { RiskParameter.KindOfEnum.HighPercentile, RiskParameter.KindOfEnum.HighRelativePE, RiskParameter.KindOfEnum.HighValue };

    /// <summary>
    /// Native spec owned through this wrapper; most calls cast it to TRiskSpecification*, while
    /// spec_erase_cdf, spec_reset and spec_set_cdf_input take it as is.
    /// </summary>
    unsafe private TRiskCDFSpec* m_Spec  = null;
    /// <summary>
    /// Stored inverted and exposed as IsLinked, so the default false means linked.
    /// </summary>
    private bool                        m_IsPersonal = false;
    /// <summary>
    /// Backing store for CustomCDF; RemoveParameter clears it directly when the Reference parameter
    /// is unlinked.
    /// </summary>
    private RiskCDF                     m_RiskCDF = null;
    /// <summary>
    /// Managed mirror of native parameters; it changes only through the methods below, not when
    /// native code alters the spec by itself.
    /// </summary>
    private ObservableCollection<RiskParameter> m_Params = new ObservableCollection<RiskParameter>();
    /// <summary>
    /// Subscribed to each RiskParameter that AddParamToCollection creates, so edits to a single
    /// parameter reach this spec.
    /// </summary>
    private PropertyChangedEventHandler m_PropertyChangedEventHandler;

    /// <summary>
    /// Adds the Needed Kind Of Parameter To The Parmas Collection
    /// </summary>
    /// <param name="Kind">The Kind Of Risk Parameter To Add</param>
    unsafe private void AddParamToCollection(TRiskParameter.TKindOf Kind)
    {
      // A null result adds nothing, but the SpecString change below is still raised.
      TRiskParameter* Param = Externs.spec_param((TRiskSpecification*) m_Spec, Kind);
      if (Param != null)
      {
        // Is It In The Collection?
        foreach (RiskParameter RParam in m_Params)
        {
          // An existing wrapper of the same kind is replaced rather than duplicated, so this path
          // keeps one entry per kind; the break is required because continuing the foreach after
          // Remove would invalidate the enumerator.
          if (RParam.Kind == (RiskParameter.KindOfEnum  )Kind)
          {
            m_Params.Remove(RParam);
            break;
          }
        }
        RiskParameter NewRParam = new RiskParameter(Param);
        NewRParam.PropertyChanged += m_PropertyChangedEventHandler;
        m_Params.Add(NewRParam);
      }
      OnPropertyChanged("SpecString");
      GC.KeepAlive(this);
    }

    /// <summary>
    /// Any change on a child parameter is reported to the native spec first, then surfaced as a
    /// SpecString change.
    /// </summary>
    unsafe private void OnParamPropertyChanged(Object sender, PropertyChangedEventArgs e)
    {
      Externs.spec_sending_string_changed((TRiskSpecification*)m_Spec);
      OnPropertyChanged("SpecString");
      GC.KeepAlive(this);
    }

    /// <summary>
    /// Completes bound pairs in the native spec only; m_Params is left untouched. With a pe_low
    /// preset it just ensures a low value exists, with pe_high a high value; otherwise a percentile
    /// or relative PE gets a matching empty value and a lone value gets an empty relative PE.
    /// </summary>
    unsafe private void AddRelatedLowHighParameters()
    {
      TRiskParameter.TPreset Preset = Externs.spec_get_preset((TRiskSpecification*)m_Spec);
      GC.KeepAlive(this);
      if (Preset == TRiskParameter.TPreset.pe_low)
      {
        if (!Externs.spec_search((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.low_value_kind))
          Externs.spec_add_empty((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.low_value_kind);
        GC.KeepAlive(this);
      }
      else
        if (Preset == TRiskParameter.TPreset.pe_high)
      {
        if (!Externs.spec_search((TRiskSpecification*)m_Spec,  TRiskParameter.TKindOf.high_value_kind))
          Externs.spec_add_empty((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.high_value_kind);
        GC.KeepAlive(this);
      }
      else
      {
        if (Externs.spec_search((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.low_relative_pe_kind)  ||
            Externs.spec_search((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.low_percentile_kind))
        {
          if (!Externs.spec_search((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.low_value_kind))
            Externs.spec_add_empty((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.low_value_kind);
        }
        if (Externs.spec_search((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.high_relative_pe_kind) ||
            Externs.spec_search((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.high_percentile_kind))
        {
          if (!Externs.spec_search((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.high_value_kind))
            Externs.spec_add_empty((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.high_value_kind);
        }
        // Example: a spec with only low_value gets low_relative_pe added here; one with only
        // high_percentile got high_value above, and since high_percentile exists, nothing more is
        // added below.
        if (Externs.spec_search((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.low_value_kind))
        {
          if ((!Externs.spec_search((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.low_relative_pe_kind)) &&
              (!Externs.spec_search((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.low_percentile_kind)))
            Externs.spec_add_empty((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.low_relative_pe_kind);
        }
        if (Externs.spec_search((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.high_value_kind))
        {
          if ((!Externs.spec_search((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.high_relative_pe_kind)) &&
              (!Externs.spec_search((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.high_percentile_kind)))
            Externs.spec_add_empty((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.high_relative_pe_kind);
        }
        GC.KeepAlive(this);
      }
    }

    #region Public Properties

    public Boolean IsLinked
    {
      get {return !m_IsPersonal;}
      set {m_IsPersonal = !value;}
    }

    /// <summary>
    /// CustomCDF must be set before Key is read or written; with m_RiskCDF null the access throws
    /// NullReferenceException.
    /// </summary>
    public virtual string Key
    {
      get { return CustomCDF.Key; }
      set
      {
        CustomCDF.Key = value;
        OnPropertyChanged("Key");
      }
    }

    public RiskCDF CustomCDF
    {
        get { return m_RiskCDF; }
        set
        {
        m_RiskCDF = value;
        OnPropertyChanged("CustomCDF");
      }
    }

    /// <summary>
    /// The getter asks HasSpecialRiskPreset; the setter swaps the reference_kind preset between
    /// pn_discrete and pn_risk and raises no property change.
    /// </summary>
    unsafe public Boolean IsDiscrete
    {
      get
      {
        Boolean tmpIsDiscrete = Externs.HasSpecialRiskPreset((TRiskSpecification*)m_Spec);
        GC.KeepAlive(this);
        return tmpIsDiscrete;
      }
      set
      {
        if (value)
          Externs.spec_replace_preset((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.reference_kind, TRiskParameter.TPreset.pn_discrete, 0);
        else
          Externs.spec_replace_preset((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.reference_kind, TRiskParameter.TPreset.pn_risk, 0);
        GC.KeepAlive(this);
      }
    }

    /// <summary>
    /// Write-only: the value is passed straight to spec_erase_cdf.
    /// </summary>
    unsafe public int CDFSize
    {
      set 
      {
        Externs.spec_erase_cdf(m_Spec, value);
        GC.KeepAlive(this);
      }
    }

    /// <summary>
    /// IndexerName makes the indexer appear as CDF to languages that use named indexed properties;
    /// both accessors delegate to the CDF entry methods.
    /// </summary>
    [IndexerName("CDF")]
    public RiskCDFEntry this[int Index]
    {
      get {return GetCDFEntry(Index);}
      set {SetCDFEntry(Index, value);}
    }

    public ObservableCollection<RiskParameter> Parameters
    {
      get { return m_Params; }
    }

    /// <summary>
    /// Returns pn_no_pn when the spec has no pdf_form_kind parameter; the cast assumes PresetEnum
    /// uses the same numeric values as TPreset.
    /// </summary>
    unsafe public RiskParameter.PresetEnum Form
    {
      get
      {
        TRiskSpecification* pSpec = (TRiskSpecification*) m_Spec;
        TRiskParameter.TPreset Preset;
        if (Externs.spec_has_param(pSpec, TRiskParameter.TKindOf.pdf_form_kind))
          Preset = Externs.spec_read_preset(pSpec, TRiskParameter.TKindOf.pdf_form_kind);
        else
          Preset = TRiskParameter.TPreset.pn_no_pn;

        GC.KeepAlive(this);
        return (RiskParameter.PresetEnum)Preset;
      }
    }

    /// <summary>
    /// Returns the spec's preset unchanged, cast to the managed enum.
    /// </summary>
    unsafe public RiskParameter.PresetEnum PEPosition
    {
      get
      {
        TRiskParameter.TPreset Position = Externs.spec_get_preset(((TRiskSpecification*) m_Spec));
        GC.KeepAlive(this);
        return (RiskParameter.PresetEnum)Position;
      }
    }

    /// <summary>
    /// Raises no property change and does not clear m_Params or m_RiskCDF.
    /// </summary>
    unsafe public void Reset()
    {
      Externs.spec_reset(m_Spec);
      GC.KeepAlive(this);
    }

    #endregion

    #region Public Functions
    /// <summary>
    /// Searches only the managed collection, not the native spec, returning the first match or
    /// null.
    /// </summary>
    public RiskParameter FindParameter(RiskParameter.KindOfEnum ParamKind)
    {
      foreach (RiskParameter NextParam in m_Params)
      {
        if (NextParam.Kind == ParamKind)
          return NextParam;
      }
      return null;
    }

		/// <summary>
		/// A null pointer and an empty string both yield null, so callers cannot tell a missing
		/// parameter from one with no text.
		/// </summary>
		unsafe public String GetParameterText(RiskParameter.KindOfEnum ParamKind)
		{
			sbyte* TextStr = Externs.spec_param_value((TRiskSpecification*)m_Spec, (TRiskParameter.TKindOf)ParamKind);
			if (TextStr != null && TextStr[0] != '\0')
			{
        GC.KeepAlive(this);
				return new String(TextStr);
      }
      else
      {
        GC.KeepAlive(this);
        return null;
      }
		}

		/// <summary>
		/// U1 marshals the return as a one-byte boolean for native callers; this check uses
		/// spec_has_param, while ParameterExists uses spec_search.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
    unsafe public bool HasParameter(RiskParameter.KindOfEnum Param)
    {
      Boolean HasParam = Externs.spec_has_param((TRiskSpecification*)m_Spec, (TRiskParameter.TKindOf)Param);
      GC.KeepAlive(this);
      return HasParam;
    }

    [return: MarshalAs(UnmanagedType.U1)]
		unsafe public bool ParameterExists(RiskParameter.KindOfEnum Param)
    {
      Boolean Exists = Externs.spec_search((TRiskSpecification*)m_Spec, (TRiskParameter.TKindOf)Param);
      GC.KeepAlive(this);
      return Exists;
    }

    [return: MarshalAs(UnmanagedType.U1)]
		unsafe public bool AddParameter(RiskParameter.KindOfEnum Param, RiskParameter.PresetEnum PresetValue)
    {
      Boolean AddOK = Externs.spec_replace_preset((TRiskSpecification*)m_Spec, (TRiskParameter.TKindOf)Param, (TRiskParameter.TPreset)PresetValue, 0);
      AddParamToCollection((TRiskParameter.TKindOf)Param);
      GC.KeepAlive(this);
      return AddOK;
    }

    [return: MarshalAs(UnmanagedType.U1)]
		unsafe public bool AddEmptyParameter(RiskParameter.KindOfEnum Param)
    {
      Boolean AddOK = Externs.spec_add_empty((TRiskSpecification*) m_Spec, (TRiskParameter.TKindOf) Param);
      AddParamToCollection((TRiskParameter.TKindOf)Param);
      GC.KeepAlive(this);
      return AddOK;
    }

		/// <summary>
		/// Adding any bound kind adds that group's relative PE and value kinds, not the kind
		/// passed: LowPercentile adds low_relative_pe and low_value. UpdateParams then runs before
		/// the native change notice and the Parameters event.
		/// </summary>
		unsafe public void AddRelatedParameter(RiskParameter.KindOfEnum Param)
		{
			if (IsLowKind(Param))
			{
        Externs.spec_add_empty((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.low_relative_pe_kind);
        Externs.spec_add_empty((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.low_value_kind);
      }
      else if (IsHighKind(Param))
      {
        Externs.spec_add_empty((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.high_relative_pe_kind);
        Externs.spec_add_empty((TRiskSpecification*)m_Spec, TRiskParameter.TKindOf.high_value_kind);
      }
			else
        Externs.spec_add_empty((TRiskSpecification*)m_Spec, (TRiskParameter.TKindOf)Param);

      UpdateParams();
      Externs.spec_sending_string_changed((TRiskSpecification*)m_Spec);
      OnPropertyChanged("Parameters");
      GC.KeepAlive(this);
    }

		/// <summary>
		/// The managed wrapper is removed, and events raised, only when spec_unlink succeeds;
		/// removing Reference also clears m_RiskCDF without raising a CustomCDF change.
		/// </summary>
		unsafe public void RemoveParameter(RiskParameter.KindOfEnum Param)
    {
      Boolean Removed = Externs.spec_unlink((TRiskSpecification*) m_Spec, (TRiskParameter.TKindOf) Param);
      if (Removed)
      {
        foreach (RiskParameter NextParam in m_Params)
        {
          if (NextParam.Kind == Param)
          {
            if (Param == RiskParameter.KindOfEnum.Reference)
              m_RiskCDF = null;

            m_Params.Remove(NextParam);
            break;
          }
        }
        Externs.spec_sending_string_changed((TRiskSpecification*)m_Spec);
        OnPropertyChanged("Parameters");
      }
      GC.KeepAlive(this);
    }

    unsafe public void RemoveRelatedParameter(RiskParameter.KindOfEnum Param)
    {
      Boolean bRemoved = false;
      if (IsLowKind(Param))
      {
        // The unlink call sits before || bRemoved so every kind in the group is unlinked; with the
        // operands swapped, short-circuiting would skip the rest once one succeeded.
        foreach (RiskParameter.KindOfEnum LowKind in LOW_KINDS)
          bRemoved = Externs.spec_unlink((TRiskSpecification*)m_Spec, (TRiskParameter.TKindOf)LowKind) || bRemoved;
      }
      else if (IsHighKind(Param))
      {
        foreach (RiskParameter.KindOfEnum HighKind in HIGH_KINDS)
          bRemoved = Externs.spec_unlink((TRiskSpecification*)m_Spec, (TRiskParameter.TKindOf)HighKind) || bRemoved;
      }
      else
        bRemoved = Externs.spec_unlink((TRiskSpecification*)m_Spec, (TRiskParameter.TKindOf)Param);

      if (bRemoved)
      {
        UpdateParams();
        Externs.spec_sending_string_changed((TRiskSpecification*)m_Spec);
        OnPropertyChanged("Parameters");
      }

      GC.KeepAlive(this);
    }

		/// <summary>
		/// For a bound kind the whole group counts: asking about LowValue returns true when only
		/// the low percentile has text. A null or empty string counts as no value.
		/// </summary>
		[return: MarshalAs(UnmanagedType.U1)]
		unsafe public bool HasValue(RiskParameter.KindOfEnum Param)
		{
			if (IsLowKind(Param))
			{
        foreach (RiskParameter.KindOfEnum kind in RiskSpecification.LOW_KINDS)
        {
          sbyte* TextStr = Externs.spec_param_value((TRiskSpecification*)m_Spec, (TRiskParameter.TKindOf)kind);
          if (TextStr != null && TextStr[0] != '\0' )
            return true;
        }
			}
			else if (IsHighKind(Param))
			{
				foreach (RiskParameter.KindOfEnum Kind in RiskSpecification.HIGH_KINDS)
				{
					sbyte* TextStr = Externs.spec_param_value((TRiskSpecification*)m_Spec, (TRiskParameter.TKindOf)Kind);
					if (TextStr != null && TextStr[0] != '\0')
          {
            GC.KeepAlive(this);
            return true;
          }
				}
			}
			else
			{
				sbyte* TextStr = Externs.spec_param_value((TRiskSpecification*)m_Spec, (TRiskParameter.TKindOf)Param);
				if (TextStr != null && TextStr[0] != '\0')
        {
          GC.KeepAlive(this);
          return true;
        }
      }

      GC.KeepAlive(this);
			return false;
    }

    /// <summary>
    /// A null entry writes NaN into confidence, multiplier and value at that index.
    /// </summary>
    unsafe public void SetCDFEntry(int Index, RiskCDFEntry NewEntry)
    {
      if (NewEntry != null)
        Externs.spec_set_cdf_input(m_Spec, Index, NewEntry.Confidence, NewEntry.Multiplier, NewEntry.Value);
      else
        Externs.spec_set_cdf_input(m_Spec, Index, Double.NaN, Double.NaN, Double.NaN);
      GC.KeepAlive(this);
    }

    /// <summary>
    /// No property change is raised, so bound views are not notified.
    /// </summary>
    unsafe public void SetPointEstimate(double newValue)
    {
      Externs.spec_set_pe((TRiskSpecification*)m_Spec, newValue);
      GC.KeepAlive(this);
    }
    #endregion

    /// <summary>
    /// Membership test against LOW_KINDS; IsHighKind does the same for HIGH_KINDS.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
		public static Boolean IsLowKind(RiskParameter.KindOfEnum Kind)
    {
      foreach (RiskParameter.KindOfEnum LowKind in LOW_KINDS)
      {
        if (Kind == LowKind)
          return true;
      }
      return false;
    }

    [return: MarshalAs(UnmanagedType.U1)]
		public static Boolean IsHighKind(RiskParameter.KindOfEnum Kind)
    {
      foreach (RiskParameter.KindOfEnum HighKind in HIGH_KINDS)
      {
        if (Kind == HighKind)
          return true;
      }
      return false;
    }

    /// <summary>
    /// Casts the native kind number to KindOfEnum without range checking.
    /// </summary>
    public static RiskParameter.KindOfEnum GetParamFromColID(Int32 ColID)
    {
      return (RiskParameter.KindOfEnum)Externs.spec_param_kind_from_OOColID(ColID);
    }

    public static Int32 GetColIDFromParam(RiskParameter.KindOfEnum ParamType)
    {
      return Externs.spec_OOColID_from_param_kind((TRiskParameter.TKindOf)ParamType);
    }

    /// <summary>
    /// Maps a distribution form to its default point-estimate position by casting through the
    /// native TPreset type.
    /// </summary>
    public static RiskParameter.PresetEnum GetDefaultPEPosition(RiskParameter.PresetEnum Form)
    {
      return (RiskParameter.PresetEnum) Externs.spec_default_pe_pos((TRiskParameter.TPreset) Form);
    }


    #region IDisposable Pattern
    // Protected implementation of Dispose pattern
    protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] Boolean disposing)
    {
      // Native memory is released only on an explicit Dispose; a call with disposing false does
      // nothing here.
      if (disposing)
      {
        // Release Native Memory Here...
        ReleaseNative();
      }
    }

    /// <summary>
    /// SuppressFinalize stops the runtime from also running a finalizer after native memory has
    /// been released here.
    /// </summary>
    public void Dispose()
    {
      Dispose(true);
      GC.SuppressFinalize(this);
    }
    #endregion
  }
}
