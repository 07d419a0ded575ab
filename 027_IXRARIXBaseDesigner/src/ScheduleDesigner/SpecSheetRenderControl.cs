/*
 * An empty class with only a parameterless constructor and no state.
 */
namespace IXRARIX.BaseDesigner.ScheduleDesigner
{
	class SpecSheetRenderControl
	{
		public SpecSheetRenderControl()
		{

		}
	}
}
