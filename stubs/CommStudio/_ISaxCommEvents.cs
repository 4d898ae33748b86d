// Stand-in for CommStudio._ISaxCommEvents, the event (source) interface of the CommStudio SaxComm ActiveX
// control, in the shape of the AxSaxCommEventMulticaster built in 001_AxCommStudio
// (AxInterop.BelriBex.Designer.cs): the sink the control calls for each of its events.
namespace CommStudio
{
	public interface _ISaxCommEvents
	{
		void OnReceive();
		void OnClickEvent();
		void OnKeyDownEvent(ref short _zkeyCode, ref short zShift, ref short _zCancel);
		void OnKeyPressEvent(ref short _zkeyAscii);
		void OnKeyUpEvent(ref short _zkeyCode, ref short zShift);
		void OnSend();
		void OnCTSChanged();
		void OnDSRChanged();
		void OnCarrierChanged();
		void OnRing();
		void OnAbortFileTransfer();
		void OnFinishFileTransfer();
		void OnWaitForFile();
		void OnPrepareFile();
		void OnStartFile();
		void OnAbortFile();
		void OnFinishFile();
		void OnTransferBlock();
		void OnOnComm();
		void OnCommand(CommCommand command, CommandState state);
		void OnDblClick();
		void OnHideEvent();
		void OnPaintEvent();
		void OnShowEvent();
		void OnMouseMoveEvent(ref short _zButton, ref short zShift, ref float _zx, ref float _zy);
		void OnMouseDownEvent(ref short _zButton, ref short zShift, ref float _zx, ref float _zy);
		void OnMouseUpEvent(ref short _zButton, ref short zShift, ref float _zx, ref float _zy);
		void OnNewConnection();
		void OnLookUpEvent();
	}
}
