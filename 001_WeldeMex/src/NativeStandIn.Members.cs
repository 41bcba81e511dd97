// Stand-in for the native ACE engine (not in the tree): the members the wrappers call that nothing defines.
// Written from the call sites; where a member has no work here it throws NotSupportedException (the work
// that the stand-in does is in NativeStandIn.cs).
#pragma warning disable
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class MatrixCollection {
	int global::System.Collections.ICollection.Count { get { throw new global::System.NotSupportedException(); } }
	global::System.Collections.Generic.IEnumerator<global::WeldeMex.Aceit.AceEngine.Matrix> global::System.Collections.Generic.IEnumerable<global::WeldeMex.Aceit.AceEngine.Matrix>.GetEnumerator() { throw new global::System.NotSupportedException(); }
	global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() { throw new global::System.NotSupportedException(); }
	public global::System.Collections.IEnumerator GetEnumerator() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class RiskSpecificationCollection {
	int global::System.Collections.ICollection.Count { get { throw new global::System.NotSupportedException(); } }
	global::System.Collections.Generic.IEnumerator<global::WeldeMex.Aceit.AceEngine.RiskSpecification> global::System.Collections.Generic.IEnumerable<global::WeldeMex.Aceit.AceEngine.RiskSpecification>.GetEnumerator() { throw new global::System.NotSupportedException(); }
	global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() { throw new global::System.NotSupportedException(); }
	public global::System.Collections.IEnumerator GetEnumerator() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class MatrixCollection {
unsafe partial class Iterator {
	global::WeldeMex.Aceit.AceEngine.Matrix global::System.Collections.Generic.IEnumerator<global::WeldeMex.Aceit.AceEngine.Matrix>.Current { get { throw new global::System.NotSupportedException(); } }
	bool global::System.Collections.IEnumerator.MoveNext() { throw new global::System.NotSupportedException(); }
	void global::System.Collections.IEnumerator.Reset() { throw new global::System.NotSupportedException(); }
	object global::System.Collections.IEnumerator.Current { get { throw new global::System.NotSupportedException(); } }
	public void ReleaseNative() { throw new global::System.NotSupportedException(); }
}
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class RiskSpecificationCollection {
unsafe partial class Iterator {
	global::WeldeMex.Aceit.AceEngine.RiskSpecification global::System.Collections.Generic.IEnumerator<global::WeldeMex.Aceit.AceEngine.RiskSpecification>.Current { get { throw new global::System.NotSupportedException(); } }
	bool global::System.Collections.IEnumerator.MoveNext() { throw new global::System.NotSupportedException(); }
	void global::System.Collections.IEnumerator.Reset() { throw new global::System.NotSupportedException(); }
	object global::System.Collections.IEnumerator.Current { get { throw new global::System.NotSupportedException(); } }
	public void delete() { throw new global::System.NotSupportedException(); }
}
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class CaseConfigurationList {
	global::System.Collections.Generic.IEnumerator<global::WeldeMex.Aceit.AceEngine.CaseConfiguration> global::System.Collections.Generic.IEnumerable<global::WeldeMex.Aceit.AceEngine.CaseConfiguration>.GetEnumerator() { throw new global::System.NotSupportedException(); }
	global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() { throw new global::System.NotSupportedException(); }
	public global::System.Collections.IEnumerator GetEnumerator() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class ColumnCollection {
unsafe partial class Iterator {
	bool global::System.Collections.IEnumerator.MoveNext() { throw new global::System.NotSupportedException(); }
	void global::System.Collections.IEnumerator.Reset() { throw new global::System.NotSupportedException(); }
	public void ReleaseIterator() { throw new global::System.NotSupportedException(); }
}
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class CaseConfigurationList {
unsafe partial class Iterator {
	bool global::System.Collections.IEnumerator.MoveNext() { throw new global::System.NotSupportedException(); }
	void global::System.Collections.IEnumerator.Reset() { throw new global::System.NotSupportedException(); }
	public void GC_Dispose() { throw new global::System.NotSupportedException(); }
}
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class GroupSeedCollection {
	int global::System.Collections.ICollection.Count { get { throw new global::System.NotSupportedException(); } }
	global::System.Collections.Generic.IEnumerator<global::WeldeMex.Aceit.AceEngine.GroupSeed> global::System.Collections.Generic.IEnumerable<global::WeldeMex.Aceit.AceEngine.GroupSeed>.GetEnumerator() { throw new global::System.NotSupportedException(); }
	global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() { throw new global::System.NotSupportedException(); }
	public global::System.Collections.IEnumerator GetEnumerator() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class VariableCollection {
	int global::System.Collections.ICollection.Count { get { throw new global::System.NotSupportedException(); } }
	global::System.Collections.Generic.IEnumerator<global::WeldeMex.Aceit.AceEngine.Variable> global::System.Collections.Generic.IEnumerable<global::WeldeMex.Aceit.AceEngine.Variable>.GetEnumerator() { throw new global::System.NotSupportedException(); }
	global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() { throw new global::System.NotSupportedException(); }
	public global::System.Collections.IEnumerator GetEnumerator() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class VariableCollection {
unsafe partial class Iterator {
	global::WeldeMex.Aceit.AceEngine.Variable global::System.Collections.Generic.IEnumerator<global::WeldeMex.Aceit.AceEngine.Variable>.Current { get { throw new global::System.NotSupportedException(); } }
	bool global::System.Collections.IEnumerator.MoveNext() { throw new global::System.NotSupportedException(); }
	object global::System.Collections.IEnumerator.Current { get { throw new global::System.NotSupportedException(); } }
	public void omk() { throw new global::System.NotSupportedException(); }
}
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class ResultsList {
	global::System.Collections.Generic.IEnumerator<global::WeldeMex.Aceit.AceEngine.Results> global::System.Collections.Generic.IEnumerable<global::WeldeMex.Aceit.AceEngine.Results>.GetEnumerator() { throw new global::System.NotSupportedException(); }
	global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() { throw new global::System.NotSupportedException(); }
	public global::System.Collections.IEnumerator GetEnumerator() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class ResultsList {
unsafe partial class Iterator {
	bool global::System.Collections.IEnumerator.MoveNext() { throw new global::System.NotSupportedException(); }
	void global::System.Collections.IEnumerator.Reset() { throw new global::System.NotSupportedException(); }
	public void GC_Dispose() { throw new global::System.NotSupportedException(); }
}
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class OffSheetItemCollection {
	global::System.Collections.Generic.IEnumerator<global::WeldeMex.Aceit.AceEngine.IOffSheetItem> global::System.Collections.Generic.IEnumerable<global::WeldeMex.Aceit.AceEngine.IOffSheetItem>.GetEnumerator() { throw new global::System.NotSupportedException(); }
	global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class GroupSeedCollection {
unsafe partial class Iterator {
	global::WeldeMex.Aceit.AceEngine.GroupSeed global::System.Collections.Generic.IEnumerator<global::WeldeMex.Aceit.AceEngine.GroupSeed>.Current { get { throw new global::System.NotSupportedException(); } }
	bool global::System.Collections.IEnumerator.MoveNext() { throw new global::System.NotSupportedException(); }
	void global::System.Collections.IEnumerator.Reset() { throw new global::System.NotSupportedException(); }
	object global::System.Collections.IEnumerator.Current { get { throw new global::System.NotSupportedException(); } }
	public void ReleaseNative() { throw new global::System.NotSupportedException(); }
}
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class OffSheetItemCollection {
unsafe partial class OffSheetIteratorBase {
	bool global::System.Collections.IEnumerator.MoveNext() { throw new global::System.NotSupportedException(); }
	public void DestroyCollection() { throw new global::System.NotSupportedException(); }
}
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class OffSheetItemList {
	global::System.Collections.Generic.IEnumerator<global::WeldeMex.Aceit.AceEngine.IOffSheetItem> global::System.Collections.Generic.IEnumerable<global::WeldeMex.Aceit.AceEngine.IOffSheetItem>.GetEnumerator() { throw new global::System.NotSupportedException(); }
	global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class OffSheetItemList {
unsafe partial class OffSheetIteratorBase {
	bool global::System.Collections.IEnumerator.MoveNext() { throw new global::System.NotSupportedException(); }
	public void DestroyCollection() { throw new global::System.NotSupportedException(); }
}
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class CaseResultsList {
	global::System.Collections.Generic.IEnumerator<global::WeldeMex.Aceit.AceEngine.CaseResultsCollection> global::System.Collections.Generic.IEnumerable<global::WeldeMex.Aceit.AceEngine.CaseResultsCollection>.GetEnumerator() { throw new global::System.NotSupportedException(); }
	global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() { throw new global::System.NotSupportedException(); }
	public global::System.Collections.IEnumerator GetEnumerator() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class CaseResultsList {
unsafe partial class Iterator {
	bool global::System.Collections.IEnumerator.MoveNext() { throw new global::System.NotSupportedException(); }
	void global::System.Collections.IEnumerator.Reset() { throw new global::System.NotSupportedException(); }
	public void GC_Dispose() { throw new global::System.NotSupportedException(); }
}
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class CaseInputs {
	void global::System.Collections.ICollection.CopyTo(global::System.Array array, int index) { throw new global::System.NotSupportedException(); }
	int global::System.Collections.ICollection.Count { get { throw new global::System.NotSupportedException(); } }
	global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() { throw new global::System.NotSupportedException(); }
	public void ReleaseNative() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class CaseInputs {
unsafe partial class Iterator {
	bool global::System.Collections.IEnumerator.MoveNext() { throw new global::System.NotSupportedException(); }
	void global::System.Collections.IEnumerator.Reset() { throw new global::System.NotSupportedException(); }
	public void ReleaseNative() { throw new global::System.NotSupportedException(); }
}
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class MilestoneProfileCollection {
	int global::System.Collections.ICollection.Count { get { throw new global::System.NotSupportedException(); } }
	global::System.Collections.Generic.IEnumerator<global::WeldeMex.Aceit.AceEngine.MilestoneProfile> global::System.Collections.Generic.IEnumerable<global::WeldeMex.Aceit.AceEngine.MilestoneProfile>.GetEnumerator() { throw new global::System.NotSupportedException(); }
	global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() { throw new global::System.NotSupportedException(); }
	public global::System.Collections.IEnumerator GetEnumerator() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class MilestoneProfileCollection {
unsafe partial class Iterator {
	global::WeldeMex.Aceit.AceEngine.MilestoneProfile global::System.Collections.Generic.IEnumerator<global::WeldeMex.Aceit.AceEngine.MilestoneProfile>.Current { get { throw new global::System.NotSupportedException(); } }
	bool global::System.Collections.IEnumerator.MoveNext() { throw new global::System.NotSupportedException(); }
	void global::System.Collections.IEnumerator.Reset() { throw new global::System.NotSupportedException(); }
	object global::System.Collections.IEnumerator.Current { get { throw new global::System.NotSupportedException(); } }
	public void ReleaseNative() { throw new global::System.NotSupportedException(); }
}
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class MilestoneProfile {
	void global::System.Collections.ICollection.CopyTo(global::System.Array array, int index) { throw new global::System.NotSupportedException(); }
	int global::System.Collections.ICollection.Count { get { throw new global::System.NotSupportedException(); } }
	global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() { throw new global::System.NotSupportedException(); }
	public string Key { get; set; }
	public void ReplaceMilestoneID(string a0, string a1) { throw new global::System.NotSupportedException(); }
	public void TMSProfileDestructor() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class ReferenceCollection {
unsafe partial class Iterator {
	bool global::System.Collections.IEnumerator.MoveNext() { throw new global::System.NotSupportedException(); }
	object global::System.Collections.IEnumerator.Current { get { throw new global::System.NotSupportedException(); } }
	public void ReleaseNative() { throw new global::System.NotSupportedException(); }
}
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class AceErrorCollection {
	int global::System.Collections.ICollection.Count { get { throw new global::System.NotSupportedException(); } }
	global::System.Collections.Generic.IEnumerator<global::WeldeMex.Aceit.AceEngine.AceError> global::System.Collections.Generic.IEnumerable<global::WeldeMex.Aceit.AceEngine.AceError>.GetEnumerator() { throw new global::System.NotSupportedException(); }
	global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() { throw new global::System.NotSupportedException(); }
	public global::System.Collections.IEnumerator GetEnumerator() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class AceErrorCollection {
unsafe partial class Iterator {
	global::WeldeMex.Aceit.AceEngine.AceError global::System.Collections.Generic.IEnumerator<global::WeldeMex.Aceit.AceEngine.AceError>.Current { get { throw new global::System.NotSupportedException(); } }
	bool global::System.Collections.IEnumerator.MoveNext() { throw new global::System.NotSupportedException(); }
	void global::System.Collections.IEnumerator.Reset() { throw new global::System.NotSupportedException(); }
	object global::System.Collections.IEnumerator.Current { get { throw new global::System.NotSupportedException(); } }
	public void ofs() { throw new global::System.NotSupportedException(); }
}
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class MilestoneProfile {
unsafe partial class Iterator {
	bool global::System.Collections.IEnumerator.MoveNext() { throw new global::System.NotSupportedException(); }
	void global::System.Collections.IEnumerator.Reset() { throw new global::System.NotSupportedException(); }
	public void Iterator_Destructor() { throw new global::System.NotSupportedException(); }
}
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class CaseInputsCollection {
	int global::System.Collections.ICollection.Count { get { throw new global::System.NotSupportedException(); } }
	global::System.Collections.Generic.IEnumerator<global::WeldeMex.Aceit.AceEngine.CaseInputs> global::System.Collections.Generic.IEnumerable<global::WeldeMex.Aceit.AceEngine.CaseInputs>.GetEnumerator() { throw new global::System.NotSupportedException(); }
	global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() { throw new global::System.NotSupportedException(); }
	public global::System.Collections.IEnumerator GetEnumerator() { throw new global::System.NotSupportedException(); }
	public void DisposeUnmanagedResources() { throw new global::System.NotSupportedException(); }
	public global::WeldeMex.Aceit.AceEngine.CaseInputs Add(global::WeldeMex.Aceit.AceEngine.CaseInputs a0, int a1) { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class CaseInputsCollection {
unsafe partial class Iterator {
	global::WeldeMex.Aceit.AceEngine.CaseInputs global::System.Collections.Generic.IEnumerator<global::WeldeMex.Aceit.AceEngine.CaseInputs>.Current { get { throw new global::System.NotSupportedException(); } }
	bool global::System.Collections.IEnumerator.MoveNext() { throw new global::System.NotSupportedException(); }
	void global::System.Collections.IEnumerator.Reset() { throw new global::System.NotSupportedException(); }
	object global::System.Collections.IEnumerator.Current { get { throw new global::System.NotSupportedException(); } }
	public void DisposeUnmanagedResources() { throw new global::System.NotSupportedException(); }
}
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class Model {
	public global::WeldeMex.Aceit.AceEngine.ModelProperties Properties { get; set; }
	public void DeleteManaged() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class Model {
unsafe partial class Iterator {
	bool global::System.Collections.IEnumerator.MoveNext() { throw new global::System.NotSupportedException(); }
	void global::System.Collections.IEnumerator.Reset() { throw new global::System.NotSupportedException(); }
	public void DeleteManaged() { throw new global::System.NotSupportedException(); }
}
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class OffSheetItemSequence {
	global::System.Collections.Generic.IEnumerator<global::WeldeMex.Aceit.AceEngine.IOffSheetItem> global::System.Collections.Generic.IEnumerable<global::WeldeMex.Aceit.AceEngine.IOffSheetItem>.GetEnumerator() { throw new global::System.NotSupportedException(); }
	global::System.Collections.IEnumerator global::System.Collections.IEnumerable.GetEnumerator() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class OffSheetItemSequence {
unsafe partial class OffSheetIteratorBase {
	bool global::System.Collections.IEnumerator.MoveNext() { throw new global::System.NotSupportedException(); }
	public void DestroyCollection() { throw new global::System.NotSupportedException(); }
}
}
}
unsafe partial class Module1 {
	internal static unsafe void DestroyConfiguration(global::TConfiguration* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void DestroySessionFormat(global::TSessionFormat* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void hzm(global::std.NodeList* a0, global::std.NodeAllocatorBase* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void CopyNativeBuffer(global::std.NativeBuffer* a0, global::std.NativeBuffer* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void DestroyNativeBuffer(global::std.NativeBuffer* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void CopyNativeVector(global::std.NativeVector* a0, global::std.NativeVector* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void DestroyNativeVector(global::std.NativeVector* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe double GetAdjustedStdDeviation(global::TRiskRow* a0, object a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::NativeItemList* CopyNativeItemList(global::NativeItemList* a0, global::NativeItemList* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe bool CheckItemIndex(global::TICE* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void DestructAction(global::TActivityDirector.TAction* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe double GetLearningPriorQuantity(global::TResults* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe double GetLearningTotalSharedQuantity(global::TResults* a0, int a1, bool a2) { throw new global::System.NotSupportedException(); }
	internal static unsafe double GetLearningCurveSlope(global::TResults* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe double GetLearningT1RefCost(global::TResults* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe double GetLearningT1Cost(global::TResults* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe double GetLearningRate(global::TResults* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe double GetLearningRateSlope(global::TResults* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe double GetLearningYearBuyQty(global::TResults* a0, int a1, int a2) { throw new global::System.NotSupportedException(); }
	internal static unsafe bool IsBrokenLearningRow(global::TResults* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::EQ_TOKEN* ConstructToken(global::EQ_TOKEN* a0, global::EQ_TOKEN* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe int GetNumberLearningBreaks(global::TResults* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe double GetLearningUnitResult(global::TResults* a0, int a1, int a2, object a3) { throw new global::System.NotSupportedException(); }
	internal static unsafe int GetLearningYearForUnit(global::TResults* a0, int a1, int a2) { throw new global::System.NotSupportedException(); }
	internal static unsafe int GetLearningBreakForUnit(global::TResults* a0, int a1, int a2) { throw new global::System.NotSupportedException(); }
	internal static unsafe double GetLearningYearResult(global::TResults* a0, int a1, int a2, object a3) { throw new global::System.NotSupportedException(); }
	internal static unsafe void TModelProperties_SetInputType(global::TModelProperties* a0, object a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe char* GetTitle(global::TCase* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe char* GetDescription(global::TCase* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe bool ConfigurationsEqual(global::TConfiguration* a0, global::TConfiguration* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void SetIsRiskEnabled(global::TCase* a0, bool a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void SetEnablePropertyRisk(global::TCase* a0, bool a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void SetRiskIterations(global::TCase* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void SetEnablePropertyRiskIterations(global::TCase* a0, bool a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void SetGroupActivationSetting(global::TCase* a0, object a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void SetEnableGroupActivation(global::TCase* a0, bool a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe bool HasEntries(global::TCase* a0, object a1, int a2) { throw new global::System.NotSupportedException(); }
	internal static unsafe void TModelProperties_SetFirstMonthlyYear(global::TModelProperties* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void TModelProperties_SetLastMonthlyYear(global::TModelProperties* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static bool NearlyEqual(double a0, double a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void TModelProperties_SetSummaryCaseID(global::TModelProperties* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void TModelProperties_SetBaselineCaseID(global::TModelProperties* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static int rand() { throw new global::System.NotSupportedException(); }
	internal static int RandomRange;
	internal static unsafe void TModelProperties_SetSearchBy(global::TModelProperties* a0, object a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe bool CheckEquation(sbyte* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void __ExceptionPtrDestroy(void* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void __ExceptionPtrCopy(void* a0, void* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void AssignIdListBase(global::std.IdListBase* a0, global::std.IdListBase* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void TidyEntryVector(global::std.EntryVector* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void TidyTaggedItemVector(global::std.TaggedItemSource* a0) { throw new global::System.NotSupportedException(); }
	internal static int TotalEntry;
	internal static unsafe global::TVariableWeb* CopyConstructVariableWeb(global::TVariableWeb* a0, global::TVariableWeb* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::EQ_TOKEN.TTokenRefList* GetProperAddressedSuccessors(global::TVariableWeb* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void TidyTagVector(global::std.TagVector* a0) { throw new global::System.NotSupportedException(); }
	internal static void ThrowBadArrayLength() { throw new global::System.NotSupportedException(); }
	internal static unsafe void* AllocateLarge(ulong a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::TTag** UninitializedMoveTags(global::TTag** a0, global::TTag** a1, global::TTag** a2, global::std.TagAllocator* a3) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::TTagManager.TTaggedItem* UninitializedMoveTaggedItems(global::TTagManager.TTaggedItem* a0, global::TTagManager.TTaggedItem* a1, global::TTagManager.TTaggedItem* a2, global::std.TaggedItemAllocator* a3) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::TCase.TEntry* UninitializedMoveEntries(global::TCase.TEntry* a0, global::TCase.TEntry* a1, global::TCase.TEntry* a2, global::std.EntryAllocator* a3) { throw new global::System.NotSupportedException(); }
	internal static global::WeldeMex.Aceit.AceEngine.CaseConfiguration.Units ModelProperties_GetUnitsFromChar(sbyte a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void DestructEntry(global::TCase.TEntry* a0, uint a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::TTokenList* GetProperDirectPredecessors(global::TVariableWeb* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void CopyConstructEntry(global::TCase.TEntry* a0, global::TCase.TEntry* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe bool IsProperLearningRow(global::TVariableWeb* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe bool IsProperSharedLearningRow(global::TVariableWeb* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe int FindProperMainSharedItem(global::TVariableWeb* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void TidyEntryCounts(global::std.EntryCountVectorBase* a0, global::std.EntryCountAllocator* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe bool IsProperMainSharedItem(global::TVariableWeb* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe long NewEntryCountHead(global::std.EntryCountAllocator* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe bool IsProperDepSharedItem(global::TVariableWeb* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::LC_INFO* GetProperLearningProperties(global::TVariableWeb* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe char* _StartingWithBuildTag = (char*)global::System.Runtime.InteropServices.Marshal.StringToHGlobalUni("StartingWithBuild");
	internal static unsafe char* _SeverityTag = (char*)global::System.Runtime.InteropServices.Marshal.StringToHGlobalUni("Severity");
	internal static unsafe char* _BlockingLevelTag = (char*)global::System.Runtime.InteropServices.Marshal.StringToHGlobalUni("BlockingLevel");
	internal static unsafe char* _MessageTag = (char*)global::System.Runtime.InteropServices.Marshal.StringToHGlobalUni("Message");
	internal static unsafe char* _RtfHelpIdTag = (char*)global::System.Runtime.InteropServices.Marshal.StringToHGlobalUni("RtfHelpID");
	internal static unsafe void LocalRiskClampClear(global::TRiskSpecList* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void CopyItemCollection(global::ItemCollection* a0, global::ItemCollection* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::HyperlinkRef* ihq(global::HyperlinkRef* a0, global::HyperlinkRef* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::NativeItemSequence* CopyNativeItemSequence(global::NativeItemSequence* a0, global::NativeItemSequence* a1) { throw new global::System.NotSupportedException(); }
	internal static void ThrowIntBufferTooLong() { throw new global::System.NotSupportedException(); }
	internal static unsafe void ReallocateIntBuffer(global::std.NativeBuffer* a0, ulong a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe int* ValueConstructInts(int* a0, ulong a1, global::std.IntAllocator* a2) { throw new global::System.NotSupportedException(); }
	internal static void ThrowDoubleVectorTooLong() { throw new global::System.NotSupportedException(); }
	internal static unsafe void ReallocateDoubleVector(global::std.DoubleVector* a0, ulong a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe double* ValueConstructDoubles(double* a0, ulong a1, global::std.DoubleAllocator* a2) { throw new global::System.NotSupportedException(); }
	internal static unsafe void AssignItemCollection(global::ItemCollection* a0, global::ItemCollection* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void DestructToken(global::EQ_TOKEN* a0) { throw new global::System.NotSupportedException(); }
	// The Weibull curve (GetWeibullCumulativePercent) needs a shape above 0 and a finish percent spent above 0 and below
	// 100; the tree names no largest shape and no default finish percent spent, so those two stay 0.
	internal static double MinWeibullShape = 0.0;
	internal static int MonthToYear(int a0, object a1) { throw new global::System.NotSupportedException(); }
	internal static double MaxWeibullShape;
	internal static double MinWeibullFinishPercentSpent = 0.0;
	internal static double MaxWeibullFinishPercentSpent = 100.0;
	internal static double DefaultWeibullFinishPercentSpent;
	internal static bool IsValidWeibullShape(double Shape) { return Shape > MinWeibullShape && !double.IsInfinity(Shape); }
	internal static bool IsValidWeibullFinishPercentSpent(double Percent) { return Percent > MinWeibullFinishPercentSpent && Percent < MaxWeibullFinishPercentSpent; }
	internal static unsafe global::TCaseManager* CopyCaseManager(global::TCaseManager* a0, global::TCaseManager* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void inu(global::std.nf* a0, long a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe char* get_ConfigFunctions_GetFunctionName(global::TConfigFunctionList.TConfigFunction a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe char* get_ConfigFunctions_GetFunctionDescription(global::TConfigFunctionList.TConfigFunction a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void ili(global::ItemCollection.iterator* a0, global::ItemCollection* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe char* _SummaryTag = (char*)global::System.Runtime.InteropServices.Marshal.StringToHGlobalUni("Summary");
	internal static unsafe char* _DescriptionTag = (char*)global::System.Runtime.InteropServices.Marshal.StringToHGlobalUni("Description");
	internal static unsafe char* _BuildRequiredTag = (char*)global::System.Runtime.InteropServices.Marshal.StringToHGlobalUni("BuildRequired");
	internal static unsafe char* _VersionDescriptionTag = (char*)global::System.Runtime.InteropServices.Marshal.StringToHGlobalUni("VersionDescription");
	internal static unsafe bool TMSProfile_RemoveEmptyMilestones(global::TMilestoneDates* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe char* _FutureCompatibilityItemListTag = (char*)global::System.Runtime.InteropServices.Marshal.StringToHGlobalUni("FutureCompatibilityItemList");
	internal static unsafe char* _RtfHelpItemListTag = (char*)global::System.Runtime.InteropServices.Marshal.StringToHGlobalUni("RtfHelpItemList");
	internal static unsafe char* _RtfHelpItemTag = (char*)global::System.Runtime.InteropServices.Marshal.StringToHGlobalUni("RtfHelpItem");
	internal static unsafe char* _IdTag = (char*)global::System.Runtime.InteropServices.Marshal.StringToHGlobalUni("Id");
	internal static unsafe void SetTagFontID(global::TTag* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe char* LocalResultResultsLabel(object a0, object a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe bool HasProperRiskStats(global::TResults* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::TResults* GetProperBuyingYearResults(global::TResults* a0, bool a1, bool a2) { throw new global::System.NotSupportedException(); }
	internal static unsafe void SetItemFont(global::TItem* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::RawRecordAa* ConstructRefList(global::RawRecordAa* a0, global::RawRecordAa* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::LC_INFO* CopyConstructLearningInfo(global::LC_INFO* a0, global::LC_INFO* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe double GetProperLearningSlope(global::TResults* a0, int a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe double GetProperYearBuyQty(global::TResults* a0, int a1, int a2) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::NativeItemCollection* CopyNativeItemCollection(global::NativeItemCollection* a0, global::NativeItemCollection* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void nfn(global::TCompatibilityError* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void ipf(global::ValueCollection.iterator* a0, global::ValueCollection* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void nfp(global::TResultsManager.iterator* a0, global::TResultsManager* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void nfp(global::TResultsManager.iterator* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void lxq(global::AccessCollection.iterator* a0, global::AccessCollection* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void iqi(global::KeyCollection.iterator* a0, global::KeyCollection* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe int* irw(int* a0, int* a1, int* a2, global::std.nl* a3) { throw new global::System.NotSupportedException(); }
	internal static unsafe bool IsNumber(sbyte* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe int nga(sbyte* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void mvv(global::WeldeMex.Aceit.AceEngine.SessionEventFunction* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void NotifySessionListeners(global::TSessionActivities* a0, global::TActivityDirector.TAction* a1, global::WeldeMex.Aceit.AceEngine.ActionDirectionEnum a2) { throw new global::System.NotSupportedException(); }
	internal static unsafe void* myi(global::zl* a0, global::NodeHeadPointer* a1) { throw new global::System.NotSupportedException(); }
	internal static int __scrt_native_dllmain_reason;
	internal static bool ndc() { throw new global::System.NotSupportedException(); }
	internal static bool hmg;
	internal static bool ndd() { throw new global::System.NotSupportedException(); }
	internal static bool hmm;
	internal static global::__scrt_native_startup_state __scrt_current_native_startup_state;
	internal static bool hme;
	internal static void ndg() { throw new global::System.NotSupportedException(); }
	internal static void _app_exit_callback() { throw new global::System.NotSupportedException(); }
	internal static void _exit_callback() { throw new global::System.NotSupportedException(); }
	internal static bool hmj;
	internal static int hmh;
	internal static void ndx() { throw new global::System.NotSupportedException(); }
	internal static unsafe void ndu(global::LanguageSupport* a0) { throw new global::System.NotSupportedException(); }
	internal static void nej(object a0) { throw new global::System.NotSupportedException(); }
	internal static object GetLockObject() { throw new global::System.NotSupportedException(); }
	internal static void ReleaseLockObject() { throw new global::System.NotSupportedException(); }
	internal static unsafe delegate*<void>* hog;
	internal static unsafe delegate*<void>* hok;
	internal static ulong hoh;
	internal static unsafe void InsertIntValue(global::IntList* a0, global::IntListNode* a1, int* a2) { throw new global::System.NotSupportedException(); }
	internal static unsafe sbyte* GetCaseName(global::TCase* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void FreeChoiceItems(global::ChoiceItemVector* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void FreeColumns(global::ColumnVector* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void FreeConfigFunctions(global::ConfigFunctionVector* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void DestroyRiskGroup(global::TRiskGroup* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe int GetNsnValue(global::TRiskSpecification* a0) { throw new global::System.NotSupportedException(); }
	internal static int UndefinedValue;
	internal static unsafe int GetNsoValue(global::TRiskSpecification* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::TRiskParameter.TPreset GetPreset(global::TRiskSpecification* a0, global::TRiskParameter.TKindOf a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe double GetRiskValue(global::TRiskSpecification* a0, object a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe int GetNsqValue(global::TRiskSpecification* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe long CreateHeadNode(global::ContainerHead* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::ListItemNode* CreateListItem(global::ItemAllocator* a0, global::ListItemNode* a1, global::ListItemValue* a2) { throw new global::System.NotSupportedException(); }
	internal static unsafe void ConstructListItem(global::ListItemValue* a0, global::ListItemValue* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void itl(global::KeyValueCollection.iterator* a0, global::KeyValueCollection* a1) { throw new global::System.NotSupportedException(); }
	internal static void ThrowLengthError() { throw new global::System.NotSupportedException(); }
	internal static unsafe void* AllocateAligned(ulong a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::TReference* CopyReferences(global::TReference* a0, global::TReference* a1, global::TReference* a2, global::ReferenceAllocator* a3) { throw new global::System.NotSupportedException(); }
	internal static unsafe void ConstructReference(global::TReference* a0, global::TReference* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void ClearItemList(global::ItemListData* a0, global::ItemAllocator* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void BeginHashIterator(global::XmlCollection.iterator* a0, global::XmlCollection* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void ResetHash(global::XmlCollection* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void AssignRecordCollection(global::RecordCollection* a0, global::RecordCollection* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void DestroyLcInfo(global::LC_INFO* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void AssignDoubleValueCore(global::DoubleValueHolder* a0, double* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void DestroyMilestoneCore(global::TMilestone* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void AssignBufferInt(global::std.NativeBuffer* a0, int* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::NodeHeadPointer* CopyElements(global::NodeHeadPointer* a0, global::NodeHeadPointer* a1, global::NodeHeadPointer* a2, global::ElementVectorBase* a3) { throw new global::System.NotSupportedException(); }
	internal static unsafe void memmove(void* a0, void* a1, ulong a2) { throw new global::System.NotSupportedException(); }
	internal static unsafe void IncrementNodeIterator(global::NodeIteratorBase* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void IncrementTreeIterator(global::TreeHead* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::TreeNode* BuyTreeHeadNode(global::NodeAllocator* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void DestroyError(global::TError* a0, uint a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void FreeTreeNodes(global::TreeNodeList* a0, global::NodeAllocator* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::NodeRef* BuyListHeadNode(global::NodeAllocatorBase* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::NodeRef* BuyListNode(global::NodeAllocatorBase* a0, global::NodeRef* a1, int* a2) { throw new global::System.NotSupportedException(); }
	internal static unsafe void FreeListNodes(global::NodeList* a0, global::NodeAllocatorBase* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void TidyMilestone(global::TMilestone* a0) { throw new global::System.NotSupportedException(); }
	internal static bool FlagValue;
	internal static unsafe void SetEngineStatus(global::TICE* a0, object a1, bool a2, bool a3) { throw new global::System.NotSupportedException(); }
	internal static unsafe void AssignInflationTableVec(global::InflationTableVec* a0, global::InflationTableVec* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void DestroyInflationTableVec(global::InflationTableVec* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void FreeContainer(global::std.ContainerBase2* a0, global::ContainerHead* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void DestroyCaseListHead(global::CaseListHead* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void AssignCaseListHead(global::CaseListHead* a0, global::CaseListHead* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void ConstructResultsIterator(global::TCaseResults.iterator* a0, global::TCaseResults* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void ConstructResultsIterator(global::TCaseResults.iterator* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void ClearColumnHead(global::ColumnHeadBase* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void its(global::KeyValueCollection* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void iun(global::std.pe* a0, global::std.ph* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe sbyte* hpo;
	internal static unsafe sbyte* hpp;
	internal static unsafe sbyte* hpq;
	internal static unsafe sbyte* hps;
	internal static unsafe sbyte* hpr;
	internal static unsafe void nis(global::TCase.iterator* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe bool IsValidName(sbyte* a0, sbyte* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void SetSearchMode(global::TModelProperties* a0, object a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe bool HasColumnTitle(global::TColumn* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void SetColumnTitle(global::TColumn* a0, sbyte* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe bool HasRiskParameter(global::TRiskSpecification* a0, object a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::TRiskParameter.TPreset GetRiskParameterPreset(global::TRiskSpecification* a0, object a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe int nkz(global::TRiskSpecification* a0, object a1) { throw new global::System.NotSupportedException(); }
	internal static int hqi;
	internal static unsafe void jci(global::std.py* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void jhg(global::TConfiguration.TInflationTable* a0, global::TConfiguration.TInflationTable* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::TConfiguration.TInflationTable* jhl(global::TConfiguration.TInflationTable* a0, global::TConfiguration.TInflationTable* a1, global::TConfiguration.TInflationTable* a2, global::std.na* a3) { throw new global::System.NotSupportedException(); }
	internal static unsafe void jho(global::TConfiguration.TInflationTable* a0, uint a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void hsm(global::std.NodeHeadPointer* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void jvq(global::std.NodeHeadPointer* a0, global::std.NodeHeadPointer* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe long jlw(global::std.qr* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void jmj(global::std.ng* a0, global::std.qr* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe long jna(global::std.qx* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void jnk(global::std.rg* a0, uint a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void jnt(global::std.qy* a0, global::std.qx* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void jof(global::KeyCollection* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void jpk(global::std.rl* a0, global::std.rk* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void nne(global::TColumnManager* a0, global::TColumn.TModifyAction* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void jqm(global::std.rx* a0, global::std.sa* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void jre(global::std.ny* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void jrt(global::std.oa* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void jsj(global::std.nw* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void lqv(global::std.aax* a0, global::std.aav* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void luo(global::std.abp* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void maq(global::std.acg* a0, global::std.acu* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void lyh(global::std.abx* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void lzy(global::std.acx* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void lyo(global::std.abv* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void mam(global::std.NativeBuffer* a0, global::std.pc* a1, global::std.pb a2, int* a3) { throw new global::System.NotSupportedException(); }
	internal static unsafe void lyt(global::std.abu* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void ims(global::RecordCollection.iterator* a0, global::RecordCollection* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe long map(global::std.ace* a0, global::std.NodeHeadPointer* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe long mbb(global::std.acu* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::EQ_TOKEN.TType* mbw(global::EQ_TOKEN.TType* a0, global::EQ_TOKEN.TType* a1, global::EQ_TOKEN.TType* a2, global::std.acn* a3) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::TRowFormat** mbz(global::TRowFormat** a0, global::TRowFormat** a1, global::TRowFormat** a2, global::std.acq* a3) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::std.ue* mce(global::std.ue* a0, global::std.ue* a1, global::std.ue* a2, global::std.acs* a3) { throw new global::System.NotSupportedException(); }
	internal static unsafe uint* mcl(uint* a0, uint* a1, uint* a2, global::std.adc* a3) { throw new global::System.NotSupportedException(); }
	internal static unsafe void kcu(global::std.ue* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe int mfx(global::std.NodeHeadPointer* a0, global::std.NodeHeadPointer* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void kcr(global::std.ue* a0, global::std.ue* a1) { throw new global::System.NotSupportedException(); }
}
unsafe partial class InflateDelegate {
	private unsafe global::std.NodeHeadPointer* GetTermFromCode(global::std.NodeHeadPointer* p0, int code) { throw new global::System.NotSupportedException(); }
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class ValidationErrorLogger {
	public void ReleaseHandle() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class SessionEventDelegate {
	private bool FireCalcProgress(int Percent) { return m_Session.FireCalcProgress(Percent); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class CaivConfiguration {
	public void DisposeUnmanagedResources() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class CaseResultsCollection {
	public void DisposeUnmanagedResources() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class RiskStatistics {
	public void ReleaseNative() { }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class Session {
	public global::WeldeMex.Aceit.AceEngine.Estimate Estimate { get; set; }
	public global::WeldeMex.Aceit.AceEngine.CaseConfigurationCollection Cases { get; set; }
	public global::WeldeMex.Aceit.AceEngine.SessionFormat Formatter { get; set; }
	public unsafe global::TCalcEngine* GetCalcEngine() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class Variable {
	public void ReleaseNative() { throw new global::System.NotSupportedException(); }
	public global::System.IntPtr References { get { throw new global::System.NotSupportedException(); } }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class AceError {
	public void ReleaseResources() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class CalculationTraceback {
	public global::WeldeMex.Aceit.AceEngine.Variable FindVariable(string a0) { throw new global::System.NotSupportedException(); }
	public void DeleteManaged() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class RiskParameter {
	public void ReleaseHandle() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class AceMilestone {
	public static unsafe global::TMilestone* MallocAndInit(global::TMilestone* a0) { throw new global::System.NotSupportedException(); }
	public void ReleaseResources() { throw new global::System.NotSupportedException(); }
	public string SpentValue { get; set; }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class RowFormat {
	public void ReleaseHandle() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class ModelProperties {
	public void ReleaseNative() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class DocumentManager {
	public void DeleteManaged() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class CaseInputs {
unsafe partial class Entry {
	public string Text { get; set; }
	public int BaseYear { get; set; }
	public global::WeldeMex.Aceit.AceEngine.CaseConfiguration.InflationType InflationType { get; set; }
	public global::WeldeMex.Aceit.AceEngine.CaseConfiguration.Units Units { get; set; }
}
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class RiskSpecificationCollection2 {
	public void Remove(string a0) { throw new global::System.NotSupportedException(); }
	public global::WeldeMex.Aceit.AceEngine.IOffSheetItem Find(string a0) { throw new global::System.NotSupportedException(); }
	public void DeleteManaged() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class CaseConfiguration {
	public void ReleaseResources() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class AceErrorCollection2 {
	public void ReleaseResources() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class VariableCollection2 {
	public void ReleaseNative() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class CaseDataHelper {
	public void ImportAESData(global::System.IO.StreamReader a0, global::WeldeMex.Aceit.AceEngine.CaseDataCollection a1) { throw new global::System.NotSupportedException(); }
	public void ImportAEIData(global::System.IO.StreamReader a0, global::WeldeMex.Aceit.AceEngine.CaseDataCollection a1) { throw new global::System.NotSupportedException(); }
	public void ImportInputsXMLData(global::System.IO.StreamReader a0, global::WeldeMex.Aceit.AceEngine.CaseDataCollection a1) { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class Tag {
	public int ID { get; set; }
	public void olf() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class TagManager {
	public void olh() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class Row {
	public void Dispose() { }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class ClipboardDataCollection {
	public bool HasCdfData { get; set; }
	public bool HasMilestoneProfileData { get; set; }
	public bool HasDataTableData { get; set; }
	public void old() { throw new global::System.NotSupportedException(); }
}
}
unsafe partial struct TICEInflator {
unsafe partial struct TSearchMode {
	public static object smByString { get; set; }
	public static object smByRate { get; set; }
	public static object smCorrelation { get; set; }
	public static object smDoubleQuick { get; set; }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class Externs {
	public static double TRS_MAX_LOW_INTERP_PCT { get; set; }
	public static double TRS_MIN_HIGH_INTERP_PCT { get; set; }
	public static double TRS_MIN_WEIBULL_ALPHA { get; set; }
	public static double TRS_MAX_WEIBULL_ALPHA { get; set; }
	public static double TRS_MIN_WEIBULL_SCALE { get; set; }
	public static double TRS_MAX_WEIBULL_SCALE { get; set; }
	public static global::WeldeMex.Aceit.AceEngine.RiskParameter.KindOfEnum spec_param_kind_from_OOColID(int a0) { throw new global::System.NotSupportedException(); }
	public static int spec_OOColID_from_param_kind(global::TRiskParameter.TKindOf a0) { throw new global::System.NotSupportedException(); }
	public static global::WeldeMex.Aceit.AceEngine.RiskParameter.PresetEnum spec_default_pe_pos(global::TRiskParameter.TPreset a0) { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class RiskCDF {
	public string Key { get; set; }
	public void ReleaseHandle() { }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class NavigationTraceback {
	public void DisposeUnmanagedResources() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class EquationCalculator {
	public void FreeEngine() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class Section {
	public string Description { get; set; }
	public void ReleaseNative() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class SessionFormat {
	public void DisposeUnmanagedResources() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class ActivityDirector {
	public global::WeldeMex.Aceit.Util.Wpf.ObservableCollection<global::WeldeMex.Aceit.AceEngine.AceAction> GetRedoStack(bool a0) { throw new global::System.NotSupportedException(); }
	public global::WeldeMex.Aceit.Util.Wpf.ObservableCollection<global::WeldeMex.Aceit.AceEngine.AceAction> GetUndoStack(bool a0) { throw new global::System.NotSupportedException(); }
	public bool IsUndoing { get; set; }
	public bool IsRedoing { get; set; }
	public global::WeldeMex.Aceit.AceEngine.AceAction GetCurrentDelegateAction(string a0) { throw new global::System.NotSupportedException(); }
	public void ReleaseResources() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class ClipboardDataCollection {
unsafe partial class CasesInfo {
	public void RefreshCaseYearRange() { throw new global::System.NotSupportedException(); }
}
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class AceAction {
	public void ReleaseResources() { throw new global::System.NotSupportedException(); }
	public object GetParameters(global::WeldeMex.Aceit.AceEngine.ActionTypeEnum a0) { throw new global::System.NotSupportedException(); }
	public virtual string Description { get { return m_Description; } }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class RiskCDFEntry {
	public string ConfidencePercentText { get; set; }
	public string ValueText { get; set; }
	public string MultiplierText { get; set; }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class GroupSeedCollection2 {
	public void RandomSeedListDestructor() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class GroupSeed {
	public void TNamedSeedDestructor() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class MatrixCollection2 {
	public void Remove(string a0) { throw new global::System.NotSupportedException(); }
	public global::WeldeMex.Aceit.AceEngine.IOffSheetItem Find(string a0) { throw new global::System.NotSupportedException(); }
	public void MatrixListDestructor() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class Matrix {
	public void MatrixDestructor() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class MilestoneProfileCollection2 {
	public void Remove(string a0) { throw new global::System.NotSupportedException(); }
	public global::WeldeMex.Aceit.AceEngine.IOffSheetItem Find(string a0) { throw new global::System.NotSupportedException(); }
	public void TMSProfileListDestructor() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class ResultsCollection {
	public void DisposeUnmanagedResources() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class AceRowClipboardHelper {
	public bool PutFixedCells(global::WeldeMex.Aceit.AceEngine.Row a0, global::System.IO.StreamWriter a1, global::System.Collections.Generic.Dictionary<string, string> a2) { throw new global::System.NotSupportedException(); }
	public bool PutYears(global::WeldeMex.Aceit.AceEngine.Row a0, global::System.IO.StreamWriter a1, global::System.Collections.Generic.Dictionary<string, string> a2) { throw new global::System.NotSupportedException(); }
	public bool PutCases(global::WeldeMex.Aceit.AceEngine.Row a0, global::System.IO.StreamWriter a1, global::System.Collections.Generic.Dictionary<string, string> a2) { throw new global::System.NotSupportedException(); }
	public bool PutDynamic(global::WeldeMex.Aceit.AceEngine.Row a0, global::System.IO.StreamWriter a1, global::System.Collections.Generic.Dictionary<string, string> a2) { throw new global::System.NotSupportedException(); }
	public bool PutCategory(global::WeldeMex.Aceit.AceEngine.Row a0, global::System.IO.StreamWriter a1, global::System.Collections.Generic.Dictionary<string, string> a2) { throw new global::System.NotSupportedException(); }
	public bool PutDynamicInputs(global::WeldeMex.Aceit.AceEngine.Row a0, global::System.IO.StreamWriter a1, global::System.Collections.Generic.Dictionary<string, string> a2) { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class ReferenceCollection {
	public void ReleaseNative() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class RiskGroup {
	public void Destroy() { }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class CaseConfigurationCollection {
	public void DisposeUnmanagedResources() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class LearningProperties {
	public void DeleteManaged() { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class Results {
	public unsafe global::WeldeMex.Aceit.AceEngine.RiskStatistics GetRiskStatsWithCode(int a0, string a1, string a2) { throw new global::System.NotSupportedException(); }
	public unsafe global::WeldeMex.Aceit.AceEngine.RiskStatistics GetRiskStatsWithCode(int a0, string a1) { throw new global::System.NotSupportedException(); }
	public void DeleteManaged() { throw new global::System.NotSupportedException(); }
}
}
unsafe partial struct Progress {
	public static global::Progress NotStarted { get; set; }
}
unsafe partial struct TICE {
unsafe partial struct TEngineStatus {
	public static int CANCELED { get; set; }
	public static int UNINITED { get; set; }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class NativeEngine {
	public static void AceCaivOptions_Reset(global::System.IntPtr a0) { throw new global::System.NotSupportedException(); }
	public static void AceCaivOptions_SetYears(global::System.IntPtr a0, int a1) { throw new global::System.NotSupportedException(); }
	public static void CaseResults_Clear(global::System.IntPtr a0) { throw new global::System.NotSupportedException(); }
	public static void CaseManager_RemoveByID(global::System.IntPtr a0, int a1) { throw new global::System.NotSupportedException(); }
	public static int NavigationTraceback_GetCycleCount(global::System.IntPtr a0) { throw new global::System.NotSupportedException(); }
	public static int NavigationTraceback_GetIterationCount(global::System.IntPtr a0, int a1) { throw new global::System.NotSupportedException(); }
	public static int NavigationTraceback_GetRowCount(global::System.IntPtr a0, int a1) { throw new global::System.NotSupportedException(); }
	public static int NavigationTraceback_GetRowNumberAt(global::System.IntPtr a0, int a1, int a2) { throw new global::System.NotSupportedException(); }
	public static void AceSessionFormat_SetRiskConfidence(global::System.IntPtr a0, bool a1) { throw new global::System.NotSupportedException(); }
	public static void AceSessionFormat_SetEuropean(global::System.IntPtr a0, bool a1) { throw new global::System.NotSupportedException(); }
	public static void ConfigManager_Remove(global::System.IntPtr a0, int a1) { throw new global::System.NotSupportedException(); }
	public static global::System.IntPtr Results_GetLatestResult(global::System.IntPtr a0) { throw new global::System.NotSupportedException(); }
	public static global::System.IntPtr ResultList_Find(global::System.IntPtr a0, int a1) { throw new global::System.NotSupportedException(); }
	public static void Results_Remove(global::System.IntPtr a0, int a1) { throw new global::System.NotSupportedException(); }
	public static void Results_Clear(global::System.IntPtr a0) { throw new global::System.NotSupportedException(); }
	public static void Results_SetOutOfDate(global::System.IntPtr a0, int a1) { throw new global::System.NotSupportedException(); }
}
}
unsafe partial struct TICEInflator {
	public static double TICEINFLATOR_LEFT_SKEW { get; set; }
	public static double TICEINFLATOR_CENTER_SKEW { get; set; }
	public static double TICEINFLATOR_RIGHT_SKEW { get; set; }
	public static double TICEINFLATOR_UNASSIGNED { get; set; } = double.NaN;
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class UnsafeNativeMethods {
	public static unsafe void TErrorSortOrder(global::TErrorList* a0, global::TError.TSortOrder a1, bool a2, global::TError.TSortOrder a3, bool a4) { throw new global::System.NotSupportedException(); }
	public static unsafe void TErrorSortOrder(global::TErrorList* a0, global::TError.TSortOrder a1, bool a2) { throw new global::System.NotSupportedException(); }
	public static unsafe void TErrorListShowError(global::TErrorList* a0, int a1) { throw new global::System.NotSupportedException(); }
	public static unsafe bool TErrorListIsErrorHidden(global::TErrorList* a0, int a1) { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class GoalSeek {
	/// <summary>
	/// The cost, per T1, of Quantity units bought after PriorQuantity: the unit curve integrated over the lot (from
	/// PriorQuantity + 0.5 to PriorQuantity + Quantity + 0.5, each unit centred on its number), through the cumulative
	/// exponent. That equals Quantity times the cost of the lot midpoint unit, the unit a goal seek would look for.
	/// </summary>
	public static double CalculateSavedCost(double PriorQuantity, double Quantity, double UnitExponent, double CumulativeExponent)
	{
		double low = PriorQuantity + 0.5, high = PriorQuantity + Quantity + 0.5;
		return (global::System.Math.Pow(high, CumulativeExponent) - global::System.Math.Pow(low, CumulativeExponent)) / CumulativeExponent;
	}
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class NativeMemory {
	public static global::System.IntPtr NULL { get; set; }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class TColumnIDs {
	public static int c_ID { get; set; }
}
}
unsafe partial struct TICEInflator {
unsafe partial struct InflatorFFI {
unsafe partial struct ValidationErrorLoggerFFI {
	internal static unsafe bool HasError(global::TValidationErrorLogger* a0, int a1, int a2) { throw new global::System.NotSupportedException(); }
}
}
}
unsafe partial struct TICEInflator {
unsafe partial struct InflatorFFI {
unsafe partial struct RiskParameterFFI {
	internal static unsafe char* GetKindStringP(global::TRiskParameter.TKindOf a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe char* GetPresetStringP(global::TRiskParameter.TPreset a0) { throw new global::System.NotSupportedException(); }
}
}
}
unsafe partial struct TICEInflator {
unsafe partial struct InflatorFFI {
unsafe partial struct RowFormatFFI {
	internal static unsafe global::WeldeMex.Aceit.AceEngine.CaseConfiguration.Units GetRowFormatUnits(global::TSmartRowFormat* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe bool GetRowFormatHasSeparator(global::TSmartRowFormat* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe bool GetRowFormatHasDecimal(global::TSmartRowFormat* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe short GetRowFormatPrecision(global::TSmartRowFormat* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe short GetRowFormatBaseYear(global::TSmartRowFormat* a0) { throw new global::System.NotSupportedException(); }
}
}
}
unsafe partial class ModuleUninitializer {
unsafe partial struct _ModuleUninitializer {
	internal static void AddHandler(global::System.EventHandler a0) { throw new global::System.NotSupportedException(); }
}
}
unsafe partial struct TICEInflator {
	public partial struct TSearchMode { }
	public enum TType { }
}
unsafe partial struct TRiskRow {
	public enum TReturnType { Factor, Percent, Value }
}
unsafe partial struct TResults {
	public enum TLearnResultType { }
}
unsafe partial struct TModelProperties {
	public enum TInputType { }
}
unsafe partial struct TConfiguration {
	public enum TGroupingActivation { }
	public enum TResultType { }
	public void PercCmplStartFromZero(bool a0) { throw new global::System.NotSupportedException(); }
	public void PercCmplStartToHundred(bool a0) { throw new global::System.NotSupportedException(); }
}
unsafe partial struct TCase {
unsafe partial struct TEntry {
	public enum TType { }
}
}
unsafe partial struct TError {
	public enum TSortOrder { }
}
unsafe partial struct RecordCollection {
	public partial struct iterator { }
}
unsafe partial struct TItem {
	public enum TItemType { }
}
unsafe partial struct XmlCollection {
	public partial struct iterator { }
}
unsafe partial struct KeyValueCollection {
	public partial struct iterator { }
}
unsafe partial struct AccessCollection {
	public partial struct iterator { }
}
unsafe partial struct TICEInflator {
unsafe partial struct InflatorFFI {
	public partial struct ValidationErrorLoggerFFI { }
	public partial struct RowFormatFFI { }
}
}
unsafe partial class ModuleUninitializer {
	public partial struct _ModuleUninitializer { }
}
unsafe partial struct TSessionActivities {
	public bool UndoStackEmpty() { throw new global::System.NotSupportedException(); }
	public bool RedoStackEmpty() { throw new global::System.NotSupportedException(); }
	public bool HasUndo() { throw new global::System.NotSupportedException(); }
	public bool HasRedo() { throw new global::System.NotSupportedException(); }
	public global::TActivityDirector.TAction* PeekUndoStack(bool a0) { throw new global::System.NotSupportedException(); }
	public global::TActivityDirector.TAction* PeekRedoStack(bool a0) { throw new global::System.NotSupportedException(); }
	public void ClearUndoStack() { throw new global::System.NotSupportedException(); }
	public void ClearRedoStack() { throw new global::System.NotSupportedException(); }
	public void Register(global::WeldeMex.Aceit.AceEngine.IListener a0) { throw new global::System.NotSupportedException(); }
	public void Unregister(global::WeldeMex.Aceit.AceEngine.IListener a0) { throw new global::System.NotSupportedException(); }
}
namespace WeldeMex.Aceit.AceEngine {
partial class MilestoneProfile { partial class Iterator { object global::System.Collections.IEnumerator.Current { get { throw new global::System.NotSupportedException(); } } } }
partial class CaseInputs { partial class Iterator { object global::System.Collections.IEnumerator.Current { get { throw new global::System.NotSupportedException(); } } } }
}
unsafe partial class Module1 {
	internal static unsafe global::TCase.TEntry* ConstructEntry(global::TCase.TEntry* a0, global::TCase.TEntry* a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe global::TCase.TEntry* ConstructEntry(global::TCase.TEntry* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void* DestroyEntry(global::TCase.TEntry* a0, uint a1) { throw new global::System.NotSupportedException(); }
	internal static unsafe void ReleaseContainer(global::std.ContainerBase2* a0, global::std.ContainerHead* a1) { }
	internal static unsafe void FreeDelegateHandle(global::DelegateHandle* a0) { FreeDelegateHandle((global::mb*)a0); }
	internal static unsafe void TidyEntryCountTable(global::std.EntryCountTableBase* a0) { throw new global::System.NotSupportedException(); }
	internal static void isq(ulong a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void isq(global::std.NativeBuffer* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void lmc(global::aab* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void* jou(global::rk* a0) { throw new global::System.NotSupportedException(); }
	internal static void FreeElements(ulong a0) { throw new global::System.NotSupportedException(); }
	internal static void FreeReferences(global::ReferenceVector* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void* jou(global::std.rk* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void __ehvec_dtor(void* ptr, ulong size, ulong count, delegate*<void*, void> destructor) { for (ulong i = 0; i < count; i++) destructor((byte*)ptr + i * size); }
	internal static unsafe void FreeElements(global::std.NativeVector* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void ReleaseIteratorProxy(global::IteratorProxyBase* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe int _stricmp(sbyte* a0, sbyte* a1) { return string.Compare(new string(a0), new string(a1), global::System.StringComparison.OrdinalIgnoreCase); }
	internal static void FreeReferences(ulong a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void nfh(global::TChunk* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void lre(global::std.abc* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void ltv(global::AbilityCollection* a0) { throw new global::System.NotSupportedException(); }
	internal static unsafe void mdr(global::std.adv* a0) { throw new global::System.NotSupportedException(); }
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class CaseConfigurationCollection {
	public global::WeldeMex.Aceit.AceEngine.CaseConfiguration Find(string a0) { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class SessionFormat {
	public void UnformatNumber(string a0, ref double a1, ref global::WeldeMex.Aceit.AceEngine.CaseConfiguration.InflationType a2, ref global::WeldeMex.Aceit.AceEngine.CaseConfiguration.Units a3, ref int a4, ref bool a5) { throw new global::System.NotSupportedException(); }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class ModelProperties {
	public object StartMonth { get; set; }
	public unsafe string Currency { get { return global::EngineHandle.Get<global::EngineEstimate>(m_MPConfig).Currency; } }
}
}

internal enum __scrt_native_startup_state { uninitialized, initializing, initialized }

internal class ThisModule { }

internal class ModuleLoadException : global::System.Exception
{
	public ModuleLoadException(string message) : base(message) { }
	public ModuleLoadException(string message, global::System.Exception inner) : base(message, inner) { }
}

internal class ModuleLoadExceptionHandlerException : ModuleLoadException
{
	public ModuleLoadExceptionHandlerException(string message, global::System.Exception inner, global::System.Exception nested) : base(message, inner) { }
}

internal static class NintPointer
{
	public static unsafe void* ToPointer(this nint value) { return (void*)value; }
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class ReferenceCollection {
	public unsafe ReferenceCollection(global::EQ_TOKEN.TTokenRefList* a0) { m_Refs = a0; }
	public unsafe ReferenceCollection(global::System.IntPtr a0) : this((global::EQ_TOKEN.TTokenRefList*)a0) { }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class VariableCollection2 {
	public unsafe VariableCollection2(global::TTokenList* a0) { m_Vars = a0; }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class LearningProperties {
	public unsafe LearningProperties(global::LC_INFO* a0) { m_Info = a0; }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class RiskGroup {
	public RiskGroup(string a0) { }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class CaseInputs {
unsafe partial class Entry {
	public Entry(string a0, int a1, double a2, global::WeldeMex.Aceit.AceEngine.CaseInputs.Entry.Type a3) { throw new global::System.NotSupportedException(); }
}
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class RiskParameter {
	public unsafe RiskParameter(global::TRiskParameter* a0) { m_RiskParameter = a0; }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class AceAction {
	public unsafe AceAction(global::TActivityDirector.TAction* Action) { m_Action = Action; }
	public AceAction(global::WeldeMex.Aceit.AceEngine.IActionable Object) { m_Object = Object; }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class Results {
	public unsafe Results(global::System.IntPtr a0) : this((global::TResults*)a0) { }
	public unsafe Results(global::TResults* a0) { m_Results = a0; }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class CaseResultsCollection {
	public CaseResultsCollection(global::System.IntPtr a0) { m_ResultsList = a0; }
}
}
namespace WeldeMex.Aceit.AceEngine {
unsafe partial class AceMilestone {
	public unsafe AceMilestone(global::WeldeMex.Aceit.AceEngine.AceMilestone Source) { m_IsPersonal = Source.m_IsPersonal; m_Milestone = Source.m_Milestone; m_MSProfiles = Source.m_MSProfiles; }
}
}
