/*
 * Declares managed views of COM interfaces exposed by a native multimedia component: processor,
 * renderer, target-device, target-format and video-format collections, sample sources and targets,
 * a stream moniker, a support-lock manager, a TV tuner, VCR transport control, a video proc-amp
 * and a stream-number list. Every interface is ComImport with a fixed Guid, so casting a COM
 * object to one makes the runtime call QueryInterface for that IID, and each method maps to a
 * vtable slot in declaration order. The versioned chains repeat their base members before adding
 * new ones, because COM interop lays out a ComImport interface from its own declarations only. No
 * method uses PreserveSig, so a failing HRESULT is thrown as an exception and each declared return
 * type is the callee's out-value. The file holds no state; all data moves through these calls.
 */
namespace LTMMLib {
    /// <summary>
    /// Two dispatch members for a processor's dialogs; both take the same kind of Dialog int, so a
    /// caller can test a value with HasDialog before passing it to ShowDialog.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("00161007-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    public interface IltmmProcessor1 {
        /// <summary>
        /// The bool is the callee's return value; a failing HRESULT surfaces as an exception rather
        /// than as false, so a caller must handle both outcomes.
        /// </summary>
        [System.Runtime.InteropServices.DispId(3)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool HasDialog(
                    [System.Runtime.InteropServices.In()] int Dialog);
        
        /// <summary>
        /// hWnd carries the owner window handle as a plain int; the DispIds 3 and 4 must keep
        /// matching the component's type library, since late-bound calls are routed by them.
        /// </summary>
        [System.Runtime.InteropServices.DispId(4)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ShowDialog(
                    [System.Runtime.InteropServices.In()] int Dialog, 
                    [System.Runtime.InteropServices.In()] int hWnd);
    }
    
    /// <summary>
    /// Extended processor collection: it redeclares the IltmmProcessors1 members in the same order
    /// with the same DispIds, then appends RegisterExternalProcessor, so one vtable reaches both
    /// the inherited slots and the new one.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("001610BC-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    public interface IltmmProcessors : IltmmProcessors1 {

        /// <summary>
        /// Returns the entry at Index as an ltmmProcessor wrapper; DispId 3 is skipped here and in
        /// the base, so ids must be copied as given and never renumbered.
        /// </summary>
        [System.Runtime.InteropServices.DispId(2)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        ltmmProcessor Item(
                    [System.Runtime.InteropServices.In()] int Index);

        /// <summary>
        /// Name is marshaled as a BSTR that the marshaler allocates and frees around the call; the
        /// int result is computed by the component, including for a name it does not hold.
        /// </summary>
        [System.Runtime.InteropServices.DispId(4)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int Find(
                    [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name);
        
        [System.Runtime.InteropServices.DispId(5)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Refresh();

        /// <summary>
        /// Index has the same int type that Find returns; how out-of-range values are handled is
        /// decided by the component and reported through a thrown HRESULT.
        /// </summary>
        [System.Runtime.InteropServices.DispId(6)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Remove(
                    [System.Runtime.InteropServices.In()] int Index);

        /// <summary>
        /// Item is passed as a COM interface pointer together with an insertion Index; a null Item
        /// becomes a null pointer on the native side.
        /// </summary>
        [System.Runtime.InteropServices.DispId(7)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Add(
                    [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ltmmProcessor Item, 
                    [System.Runtime.InteropServices.In()] int Index);
        
        [System.Runtime.InteropServices.DispId(8)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void RemoveAll();
        
        /// <summary>
        /// The one member new to this interface; it must stay after RemoveAll so that the slots
        /// copied from IltmmProcessors1 keep their positions. fRegister is a managed bool passed by
        /// value, and Name is marshaled as a BSTR.
        /// </summary>
        [System.Runtime.InteropServices.DispId(9)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void RegisterExternalProcessor(
                    [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name, 
                    [System.Runtime.InteropServices.In()] bool fRegister);
    }
    
    /// <summary>
    /// Base processor collection whose member order is duplicated in IltmmProcessors; any change
    /// here must be mirrored there in the same position and with the same DispId.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("00161008-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    public interface IltmmProcessors1 {
        /// <summary>
        /// Same Item signature and DispId as in IltmmProcessors, so either view returns the
        /// processor at Index.
        /// </summary>
        [System.Runtime.InteropServices.DispId(2)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        ltmmProcessor Item(
                    [System.Runtime.InteropServices.In()] int Index);
        
        [System.Runtime.InteropServices.DispId(4)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int Find(
                    [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name);
        
        [System.Runtime.InteropServices.DispId(5)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Refresh();

        [System.Runtime.InteropServices.DispId(6)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Remove(
                    [System.Runtime.InteropServices.In()] int Index);
        
        /// <summary>
        /// Unlike the target-format collections, Add here takes an existing processor object, not a
        /// name string.
        /// </summary>
        [System.Runtime.InteropServices.DispId(7)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Add(
                    [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ltmmProcessor Item, 
                    [System.Runtime.InteropServices.In()] int Index);

        /// <summary>
        /// Last slot of this interface; IltmmProcessors places its added member right after this
        /// one.
        /// </summary>
        [System.Runtime.InteropServices.DispId(8)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void RemoveAll();
    }
    
    /// <summary>
    /// Read-only renderer collection: lookup by index or name plus Refresh, with no Add or Remove;
    /// its DispIds jump from 2 to 5.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("0016102E-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    public interface IltmmRenderers {
        /// <summary>
        /// Returns the renderer at Index as an ltmmRenderer wrapper.
        /// </summary>
        [System.Runtime.InteropServices.DispId(2)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        ltmmRenderer Item(
                    [System.Runtime.InteropServices.In()] int Index);
        
        /// <summary>
        /// Name goes out as a BSTR and an int comes back; DispId 5 here differs from the 4 used by
        /// Find in the processor collections.
        /// </summary>
        [System.Runtime.InteropServices.DispId(5)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int Find(
                    [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name);

        /// <summary>
        /// Takes and returns nothing, so any re-enumeration happens entirely inside the component.
        /// </summary>
        [System.Runtime.InteropServices.DispId(6)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Refresh();
    }
    
    /// <summary>
    /// Sending side for media samples: GetSampleBuffer returns an ltmmMediaSample and DeliverSample
    /// accepts the same type, so a buffer obtained from one call can be handed to the other; the
    /// media type is read and written as an ltmmMediaType.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("0016100D-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    public interface IltmmSampleSource {
        /// <summary>
        /// Returns the current media type as an ltmmMediaType wrapper.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        ltmmMediaType GetMediaType();
        
        /// <summary>
        /// MediaType is marshaled as an interface pointer; null becomes a null pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispId(2)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetMediaType(
                    [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ltmmMediaType MediaType);

        /// <summary>
        /// TimeOut is passed as an int whose unit and special values belong to the component.
        /// </summary>
        [System.Runtime.InteropServices.DispId(3)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        ltmmMediaSample GetSampleBuffer(
                    [System.Runtime.InteropServices.In()] int TimeOut);

        /// <summary>
        /// MediaSample carries no In attribute, unlike the other parameters, but as a by-value
        /// interface reference it still marshals inbound only; TimeOut comes first, so argument
        /// order matters.
        /// </summary>
        [System.Runtime.InteropServices.DispId(4)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void DeliverSample(
                    [System.Runtime.InteropServices.In()] int TimeOut, 
                    [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ltmmMediaSample MediaSample);

        /// <summary>
        /// Takes only a TimeOut, so no sample object is involved in this call.
        /// </summary>
        [System.Runtime.InteropServices.DispId(5)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void DeliverEndOfStream(
                    [System.Runtime.InteropServices.In()] int TimeOut);
    }
    
    /// <summary>
    /// Receiving side for media samples: a caller states the accepted type, can read back the
    /// accepted and the connected type through separate getters, and pulls samples with GetSample.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("0016100E-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    public interface IltmmSampleTarget {
        /// <summary>
        /// pMediaType is marshaled as an interface pointer; null becomes a null pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetAcceptedMediaType(
                    [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ltmmMediaType pMediaType);

        [System.Runtime.InteropServices.DispId(2)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        ltmmMediaType GetAcceptedMediaType();
        
        /// <summary>
        /// A separate getter from GetAcceptedMediaType, so the connected type is a distinct value
        /// held by the component.
        /// </summary>
        [System.Runtime.InteropServices.DispId(3)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        ltmmMediaType GetConnectedMediaType();
        
        /// <summary>
        /// lTimeout bounds the wait in units defined by the component; a timeout or failure arrives
        /// as an exception, since the return slot holds only the sample.
        /// </summary>
        [System.Runtime.InteropServices.DispId(4)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        ltmmMediaSample GetSample(
                    [System.Runtime.InteropServices.In()] int lTimeout);
    }
    
    /// <summary>
    /// No DispIds appear on its methods, so calls bind by vtable slot alone; swapping SetStream and
    /// GetStream would route each call to the other's implementation.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("0016105A-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    [System.Runtime.InteropServices.InterfaceType(((short)(1)))]
    public interface IltmmStreamMoniker {
        /// <summary>
        /// pStream is marshaled as an IStream interface pointer; null becomes a null pointer.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetStream(
                    [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] IStream pStream);
        
        /// <summary>
        /// Returns the stream through an out parameter rather than a return value; the caller's
        /// variable is assigned from the pointer the component writes.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void GetStream(
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out IStream ppStream);
    }
    
    /// <summary>
    /// Queries and clears locks on numbered features: IsSupportLocked takes a Support int, and
    /// UnlockSupport takes the same kind of int plus a string Key.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("001610A2-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    public interface IltmmSupportManager {
        [System.Runtime.InteropServices.DispId(1)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool IsSupportLocked(
                    [System.Runtime.InteropServices.In()] int Support);
        
        /// <summary>
        /// Key is marshaled as a BSTR; an unlock that the component rejects arrives as an
        /// exception, because the method returns nothing.
        /// </summary>
        [System.Runtime.InteropServices.DispId(2)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void UnlockSupport(
                    [System.Runtime.InteropServices.In()] int Support, 
                    [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Key);
    }
    
    /// <summary>
    /// Tuner control whose DispIds are 1, 9, 10, 16, 17, 19 and 20; they are not contiguous and
    /// must be kept as given.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("00161058-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    public interface IltmmTVTuner {
        /// <summary>
        /// Three ints in a fixed order: Channel, then VideoSubChannel, then AudioSubChannel;
        /// transposing the sub-channel arguments would compile but send different values.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetChannel(
                    [System.Runtime.InteropServices.In()] int Channel, 
                    [System.Runtime.InteropServices.In()] int VideoSubChannel, 
                    [System.Runtime.InteropServices.In()] int AudioSubChannel);
        
        /// <summary>
        /// hCurrentUser is passed as a plain int handle; Logout takes no argument.
        /// </summary>
        [System.Runtime.InteropServices.DispId(9)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Logon(
                    [System.Runtime.InteropServices.In()] int hCurrentUser);
        
        [System.Runtime.InteropServices.DispId(10)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Logout();
        
        /// <summary>
        /// Takes a Channel and returns an int computed by the component.
        /// </summary>
        [System.Runtime.InteropServices.DispId(16)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int AutoTune(
                    [System.Runtime.InteropServices.In()] int Channel);

        /// <summary>
        /// Takes no arguments; whatever AutoTune produced is kept inside the component.
        /// </summary>
        [System.Runtime.InteropServices.DispId(17)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void StoreAutoTune();
        
        /// <summary>
        /// Writes an InputType for the entry at Index; GetInputType reads it back for the same
        /// Index.
        /// </summary>
        [System.Runtime.InteropServices.DispId(19)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SetInputType(
                    [System.Runtime.InteropServices.In()] int Index, 
                    [System.Runtime.InteropServices.In()] int InputType);
        
        [System.Runtime.InteropServices.DispId(20)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int GetInputType(
                    [System.Runtime.InteropServices.In()] int Index);
    }
    
    /// <summary>
    /// Read-only collection of target devices, shaped like IltmmRenderers: Item, Find by name and
    /// Refresh, with DispIds 2, 5 and 6.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("00161046-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    public interface IltmmTargetDevices {
        /// <summary>
        /// Returns the device at Index as an ltmmTargetDevice wrapper.
        /// </summary>
        [System.Runtime.InteropServices.DispId(2)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        ltmmTargetDevice Item(
                    [System.Runtime.InteropServices.In()] int Index);
        
        [System.Runtime.InteropServices.DispId(5)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int Find(
                    [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name);
        
        [System.Runtime.InteropServices.DispId(6)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Refresh();
    }
    
    /// <summary>
    /// Newest target-format interface: it repeats IsValidCompressor from IltmmTargetFormat2 with
    /// new and DispId 11, then adds four cache members with DispIds 15 to 18.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("0016109B-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    public interface IltmmTargetFormat : IltmmTargetFormat2 {
        /// <summary>
        /// Name goes out as a BSTR; the answer is an int, not a bool, so callers compare it against
        /// the component's own values.
        /// </summary>
        [System.Runtime.InteropServices.DispId(11)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        new int IsValidCompressor(
                    [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name);
        
        /// <summary>
        /// Returns a raw IUnknown as object; using it requires a cast to a concrete interface,
        /// which performs QueryInterface and throws if the object lacks that interface.
        /// </summary>
        [System.Runtime.InteropServices.DispId(15)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return:
            System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IUnknown)]
        object GetCacheObject(
                    [System.Runtime.InteropServices.In()] int ObjType);
        
        /// <summary>
        /// Takes the same ObjType but marshals the result as IDispatch, so it can be called
        /// late-bound, for example through dynamic, without a matching managed interface.
        /// </summary>
        [System.Runtime.InteropServices.DispId(16)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return:
            System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object GetCacheObjectDispatch(
                    [System.Runtime.InteropServices.In()] int ObjType);
        
        /// <summary>
        /// Mirrors HasDialog on IltmmProcessor1 for the cache dialogs.
        /// </summary>
        [System.Runtime.InteropServices.DispId(17)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        bool HasCacheDialog(
                    [System.Runtime.InteropServices.In()] int Dialog);
        
        /// <summary>
        /// hWnd is the owner window handle passed as an int, as in ShowDialog.
        /// </summary>
        [System.Runtime.InteropServices.DispId(18)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void ShowCacheDialog(
                    [System.Runtime.InteropServices.In()] int Dialog, 
                    [System.Runtime.InteropServices.In()] int hWnd);
    }
    
    /// <summary>
    /// Middle link of the target-format chain; its only declaration is IsValidCompressor, marked
    /// new with DispId 11, which IltmmTargetFormat repeats in turn.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("00161093-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    public interface IltmmTargetFormat2 : IltmmTargetFormat1 {
        /// <summary>
        /// Same signature and DispId as the copy in IltmmTargetFormat, so either view calls the
        /// same dispatch member.
        /// </summary>
        [System.Runtime.InteropServices.DispId(11)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        new int IsValidCompressor(
                    [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name);
    }

    /// <summary>
    /// Top of a three-level collection chain that adds no member of its own: all three levels
    /// declare Item, Find, Remove, Add and RemoveAll in that order with DispIds 2, 5, 6, 7 and 8,
    /// so each managed view lays out the same five slots.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("0016109C-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    public interface IltmmTargetFormats : IltmmTargetFormats2 {
        /// <summary>
        /// Returns the format at Index as an ltmmTargetFormat wrapper.
        /// </summary>
        [System.Runtime.InteropServices.DispId(2)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        new ltmmTargetFormat Item(
                    [System.Runtime.InteropServices.In()] int Index);
        
        [System.Runtime.InteropServices.DispId(5)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int Find(
                    [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name);
        
        [System.Runtime.InteropServices.DispId(6)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Remove(
                    [System.Runtime.InteropServices.In()] int Index);
        
        /// <summary>
        /// Unlike the processor collection's Add, this takes a Name string as a BSTR and an
        /// insertion Index, not an existing object.
        /// </summary>
        [System.Runtime.InteropServices.DispId(7)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Add(
                    [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name, 
                    [System.Runtime.InteropServices.In()] int Index);

        [System.Runtime.InteropServices.DispId(8)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        new void RemoveAll();
    }
    
    /// <summary>
    /// Base of the target-format collection chain; its member order is copied by
    /// IltmmTargetFormats2 and IltmmTargetFormats, so changes must be repeated at both levels.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("00161044-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    public interface IltmmTargetFormats1 {
        [System.Runtime.InteropServices.DispId(2)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        ltmmTargetFormat Item(
                    [System.Runtime.InteropServices.In()] int Index);
        
        [System.Runtime.InteropServices.DispId(5)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int Find(
                    [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name);
        
        [System.Runtime.InteropServices.DispId(6)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Remove(
                    [System.Runtime.InteropServices.In()] int Index);
        
        [System.Runtime.InteropServices.DispId(7)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Add(
                    [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name, 
                    [System.Runtime.InteropServices.In()] int Index);
        
        /// <summary>
        /// Last slot of the chain; neither derived level appends anything after it.
        /// </summary>
        [System.Runtime.InteropServices.DispId(8)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void RemoveAll();
    }
    
    /// <summary>
    /// Middle level of the collection chain, repeating the base's five members unchanged.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("00161094-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    public interface IltmmTargetFormats2 : IltmmTargetFormats1 {
        [System.Runtime.InteropServices.DispId(2)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        new ltmmTargetFormat Item(
                    [System.Runtime.InteropServices.In()] int Index);
        
        [System.Runtime.InteropServices.DispId(5)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int Find(
                    [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name);
        
        [System.Runtime.InteropServices.DispId(6)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Remove(
                    [System.Runtime.InteropServices.In()] int Index);
        
        [System.Runtime.InteropServices.DispId(7)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Add(
                    [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string Name, 
                    [System.Runtime.InteropServices.In()] int Index);

        [System.Runtime.InteropServices.DispId(8)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        new void RemoveAll();
    }
    
    /// <summary>
    /// VCR transport control with fifteen members and contiguous DispIds 1 to 15; the first
    /// thirteen take no arguments and return nothing, so a failure from any of them can surface
    /// only as an exception.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("0016103E-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    public interface IltmmVCRControl {
        /// <summary>
        /// Play, Stop and Pause are separate calls; any order between them is enforced by the
        /// component, not here.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Play();
        
        [System.Runtime.InteropServices.DispId(2)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Stop();
        
        [System.Runtime.InteropServices.DispId(3)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Pause();

        [System.Runtime.InteropServices.DispId(4)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void FastForward();
        
        [System.Runtime.InteropServices.DispId(5)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Rewind();

        /// <summary>
        /// Record and PauseRecording are distinct from Play and Pause, so recording state is driven
        /// by its own pair of calls.
        /// </summary>
        [System.Runtime.InteropServices.DispId(6)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Record();
        
        [System.Runtime.InteropServices.DispId(7)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void PauseRecording();
        
        [System.Runtime.InteropServices.DispId(8)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void StepForward();
        
        [System.Runtime.InteropServices.DispId(9)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void StepBackward();
        
        /// <summary>
        /// The four fastest or slowest calls each select a fixed speed and direction; none takes a
        /// rate argument.
        /// </summary>
        [System.Runtime.InteropServices.DispId(10)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void FastestForward();
        
        [System.Runtime.InteropServices.DispId(11)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SlowestForward();

        [System.Runtime.InteropServices.DispId(12)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void FastestReverse();
        
        [System.Runtime.InteropServices.DispId(13)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SlowestReverse();

        /// <summary>
        /// Returns the timecode as a single int; SeekTimecode takes an int Timecode, and the
        /// encoding of both is decided by the component.
        /// </summary>
        [System.Runtime.InteropServices.DispId(14)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int ReadTimecode();
        
        [System.Runtime.InteropServices.DispId(15)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void SeekTimecode(
                    [System.Runtime.InteropServices.In()] int Timecode);
    }
    
    /// <summary>
    /// Lookup-only collection of video formats: Item by index and a Find that matches on three
    /// keys, with no Refresh, Add or Remove.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("0016108A-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    public interface IltmmVideoFormats {
        /// <summary>
        /// Returns the format at Index as an ltmmVideoFormat wrapper.
        /// </summary>
        [System.Runtime.InteropServices.DispId(2)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        ltmmVideoFormat Item(
                    [System.Runtime.InteropServices.In()] int Index);
        
        /// <summary>
        /// SubType is marshaled as a BSTR and Width and Height as ints; all three are passed in one
        /// call and an int comes back.
        /// </summary>
        [System.Runtime.InteropServices.DispId(5)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int Find(
                    [System.Runtime.InteropServices.In()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string SubType, 
                    [System.Runtime.InteropServices.In()] int Width, 
                    [System.Runtime.InteropServices.In()] int Height);
    }
    
    /// <summary>
    /// Property access keyed by an int id: GetRange reports bounds, step, default and capability
    /// flags, Set writes a value with flags, and Get reads a value and its flags back.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("00161082-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    public interface IltmmVideoProcAmp {
        /// <summary>
        /// Each of the five out ints is written by the callee, so the caller's variables need no
        /// prior values; their order after property is pMin, pMax, pSteppingDelta, pDefault,
        /// pCapsFlags.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void GetRange(
                    [System.Runtime.InteropServices.In()] int property, 
                    out int pMin, 
                    out int pMax, 
                    out int pSteppingDelta, 
                    out int pDefault, 
                    out int pCapsFlags);
        
        /// <summary>
        /// lValue and Flags are both plain ints passed by value; whether lValue must lie within
        /// GetRange's bounds is checked, if at all, by the component.
        /// </summary>
        [System.Runtime.InteropServices.DispId(2)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Set(
                    [System.Runtime.InteropServices.In()] int property, 
                    [System.Runtime.InteropServices.In()] int lValue, 
                    [System.Runtime.InteropServices.In()] int Flags);
        
        /// <summary>
        /// Returns the value and its flags through two out ints rather than a return value.
        /// </summary>
        [System.Runtime.InteropServices.DispId(3)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void Get(
                    [System.Runtime.InteropServices.In()] int property, 
                    out int lValue, 
                    out int Flags);
    }
    
    /// <summary>
    /// Holds a list of stream numbers: AddStream and RemoveStream take a stream number, and
    /// GetStream reads one back by position; DispId 2 is skipped.
    /// </summary>
    [System.Runtime.InteropServices.ComImport()]
    [System.Runtime.InteropServices.Guid("00161056-B1BA-11CE-ABC6-F5B2E79D9E3F")]
    [System.Runtime.InteropServices.TypeLibType(((short)(4160)))]
    public interface IltmmWMMutualExclusion {
        /// <summary>
        /// Index selects a position in the list and the int returned is the stream number stored
        /// there, the same kind of value AddStream takes.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        int GetStream(
                    [System.Runtime.InteropServices.In()] int Index);

        [System.Runtime.InteropServices.DispId(3)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void AddStream(
                    [System.Runtime.InteropServices.In()] int StreamNum);
        
        /// <summary>
        /// Takes a stream number, not an Index, so removal is by value rather than by position.
        /// </summary>
        [System.Runtime.InteropServices.DispId(4)]
        [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        void RemoveStream(
                    [System.Runtime.InteropServices.In()] int StreamNum);
    }
}
