Imports System.Net.Sockets
Imports System.Threading
Imports Weltenor.Base.Server
Imports Weltenor.Base.Extension
Imports Weltenor.Base.Extension.SocketStructures


''' <summary>
''' Interface for the class QuavitoUsrCtrl. This defines the methods the third party programmer needs to write and how MDP will call those methods.
''' </summary>

Public Interface IQuavitoUsrCtrl
    ''' <summary>
    ''' This property will be set by the MDP when its instantiating the class at the beginning. This is used by the class to get access to the remote servers (REUTERS, BLOOMBERG, DEX, ... etc).
    ''' </summary>
    ''' <value>A reference to a new instance of QuavitoGatewayAccessBaseClass. A new instance is created and initialized by the MDP, the job of this control is only to use it whenever it needs access to a remote server.</value>
    ''' <remarks>When ever the control needs to access a remote server (lets say REUTERS to fetch 5 day EURUSD candle data), it must use this reference to connect to the server. However it must be done inside a thread so that the MDP is not freezed until the control gets the information. All access to remote servers are handled by a thread. When the thread completes an event is fired by the QuavitoGatewayAccess object (No need to worry about those events, MDP does those handlings).
    '''              one important thing to note about the functioning of QuavitoGatewayAccessBaseClass is, it works based on histories. So if you create a normal user control (Say EURUSD Rates) and have 5 instance of that on the screen, you do NOT need to issue 5 fetch request. This control only needs to issue a request for one instance. When the MDP recieves the data, it will distribute it to all instance of EURUSD QuavitoRateCtrl’s by firing the methods GatewayAccessAction() and GatewayAccessReady() by this control object. So you need to implement the Sub GatewayAccessReady() so that your control can recieve the message. so, how does your control know that the Software is waiting for the data? Thats where the property QuavitoIsBussy comes in. When you issue a QuavitoFetch() call to the QuavitoGatewayAccess instance, you need to set QuavitoIsBussy to TRUE. If you were an instance of EURUSD “QuavitoRateCtrl” control then the MDP (or software) will disable initiation of other databases (fetches) to the Server when there is at least one instance is busy. So basically QuavitoIsBussy is set to TRUE just before doing a QuavitoGateWayAccess.QuavitoFetch() call and it will be set to FALSE when the call is completed. Read the method Sub GatewayAccessReady() for more reading.
    '''             For visualy ‘NON-EXPOSED’ controls, you do NOT need to use this property. If a control has noting to do with REUTERS, BLOOMBERG or DEX 2000 QuavitoSrvr’s, then you do NOT need to use this property. All the properties or events related to QuavitoSrvr’s will be in visible controls. Visual components like your drop down menu is a visible control. your contect menu is a visible non-exposed control. Using the dropdown menu you can select the EURJPY instead of EURUSD. Now who will get this information and who will handel it? This only acts on it own and do nothing to Reuters? So dont need to accesto Reuters.
    '''             visible control is visible eg: ControlPageright. Nonvisible control are the submodules/submenu eg: my account under the tools in left menu of ControlPageright.
    ''' 
    ''' </remarks>
    WriteOnly Property QuavitoGateWayAccess() As QuavitoGatewayAccessBaseClass


    ''' <summary>
    ''' When this property is set to True, the MDP or software will not initiate any fetches to the DataBase Server (Requests for Data Bases). If all registered controls have this property set to FALSE then the software is NOT bussy and so it will process other controls that have work to do with the DataBases. This can be useful when you need to download data from a database. For example, if you have the ‘EURUSD Rates’ control and you set the TimeFrame to 5 days with 1 hour candles on the chart, then you will have to download the 4000 sets of one hour candles (That is 1 year 4,000 hours of market is open or lets say 166 days x 24 market hours) to be able to draw the 120 one hour candles for 5 days duration. When you download the 4000 candles, the control will set the QuavitoIsBussy to TRUE, and so no other control will issue requests to the DB (data Base) sever … IF AND ONLY IF ALL THE REGISTERED (the instances of any user control is registered by the constructor) CONTROLS also HAS THIS VALUE SET TO TRUE, should the software be shown as BUSSY while it downloads the 4000 records.
    ''' When a User control is registered by its constructor, it (you are creating a new User Control) passes a ‘reference’ to the user control object to the main MDP form and register itself with the main MDP form. This is so that, when the user control completes its assigned task it sets this property to TRUE (QuavitoIsBussy = True), then the MDP checks if ALL the instances of ALL the controls are QuavitoIsBussy = False (Not Bussy). If then, the MDP would change the caption of the software, if the software was search for something, it would turn that button back to its original color.
    ''' </summary>
    ''' <value>TRUE or FALSE Boolian value</value>
    ''' <remarks></remarks>
    ReadOnly Property QuavitoIsBussy() As Boolean

    ''' <summary>
    ''' This method is called by the MDP when it instantiates or clone a new instance of this class. 
    ''' </summary>
    ''' <returns>Return a value of TRUE or FALSE</returns>
    ''' <remarks>Class should be initialized using the property QuavitoGateWayAccess. 
    ''' </remarks>
    Function QuavitoInitialize() As Boolean


    ''' <summary>
    ''' This is similar to the method QuavitoInitialize(). The difference is, you can pass some value to the method using this method. This method is used to initialize the class with the Data.  This method is used to initialize a new control that we cloned from our first User Control.  
    ''' </summary>
    ''' <param name="Data">This object type is used to send any kind of initialization DATA to this control. In the MenuCtrl we are in the process of adding instances of our User Controls (instance of EURUSD Rate, EURJPY Rate, GBPUSD Rates, ... etc) to the container panel (QuavitoUserCtrlPanel class). We have already added the first instance using the QuavitoInitialize() method. Now we need to add the next instance, using this QuavitoInitialize(Data As Object) passing a reference to the first object (Which is already instantiated). as this first parameter. Its up to the implementer to decide what meaning the Data as, and what method a data type needs to convert to an ‘Object’ type to pass it as the first parameter. When initialing a control, we can leave that parameter as nothing (DBNull.Value) OR we can send a reference of the first instance we already created. If we are programming the EURUSD Rates control (which is a specialized control) then we will know, the reference will be of EURUSD reference. We will do a Cast (lets say luaUsd = CType(Data, XXXX)) and set the first instance QuavitoGateWayAccess to our cloned QuavitoGateWayAccess can be done as an assignment method. So, the QuavitoInitialize(Data AS Object) doesn’t necessarily have to clone if you dont wont it to clone. In the control cloning area we are sending Nothing as a Data. </param>
    ''' <returns>TRUE - The receiving control acknowledges the successful completion of the initialization. </returns>
    ''' <remarks>This method is called immediately after creating an instance of QuavitoUsrCtrl using its constructor. 
    ''' </remarks>
    Function QuavitoInitialize(ByVal Data As Object) As Boolean


    ''' <summary>
    ''' Make sure that the control gets into some initialization state before receiving a command. If this control is a simulating control and choosed to visualize certain actions (i.e. replay), it may want to initialize some controls state before the simulation can start. In this sub, the control is required to prepare simulation. The ActionCommand sent to be emplemented.
    ''' </summary>
    ''' <param name="ActionCommand">This is your simulation class string command to call. You implement the InitializeAction() and call the internal simulation implementation command.</param>
    ''' <returns>TRUE - If the command got processed by the control. The software will call several controls by this description. If a control didn't process the command and returned FALSE, the software will resend the command to the next control and expect TRUE to be returned after a successful action processing.</returns>
    ''' <remarks></remarks>
    Function QuavitoInitAction(ByVal ActionCommand As String) As Boolean


    ''' <summary>
    ''' Make sure that the control gets into some initialize state before receiving a command. If this control is a simulating control and choosed to visualize certain actions (i.e. replay), it may want to initialize some controls state before the simulation can start. In this sub, the control is required to prepare simulation. The ActionCommand sent to be emplemented.
    ''' </summary>
    ''' <param name="ActionCommand">This is your simulation class string command to call. You implement the InitializeAction() and call the internal simulation implementation command.</param>
    ''' <param name="Data">It matches your simulation class action command. This is a representative data type that can be used to run the simulation action.</param>
    ''' <returns>TRUE - If the command got processed by the control. The software will call several controls by this description. If a control didn't process the command and returned FALSE, the software will resend the command to the next control and expect TRUE to be returned after a successful action processing.</returns>
    ''' <remarks></remarks>
    Function QuavitoInitAction(ByVal ActionCommand As String, ByVal Data As Object) As Boolean


    ''' <summary>
    ''' This property is just in case the calling process may want to know the result on its action while talking to this class. This is a fallback property that most controls don't need to implement to get benefited.
    ''' </summary>
    ''' <value>This is a carrier parameter that carries your QuavitoGateWayAccess fetch result to the calling control/controls. Its advised highly to make sure that null is returned, when just after 'Call QuavitoGateWayAccess.QuavitoFetch(...)', this property is queried.</value>
    ''' <remarks></remarks>
    ReadOnly Property QuavitoActionResultData() As Object


    ''' <summary>
    ''' Returns TRUE/FALSE value.
    ''' </summary>
    ''' <value>TRUE - An action request or result returned with exception(s). This means the QuavitoLastException has a valid exception object set.</value>
    ''' <remarks>FALSE - This value is returned when the requested action ended up gracefully answered, or, no request was ever happened that is pended.</remarks>
    ReadOnly Property QuavitoHasException() As Boolean


    ''' <summary>
    ''' Query the last occured exception object
    ''' </summary>
    ''' <value>It returns the last occured exception object.</value>
    ''' <remarks></remarks>
    ReadOnly Property QuavitoLastException() As Exception


End Interface


''' <summary>
''' The action arguments are passed ByVal, so a handler cannot replace the
''' QuavitoGatewayAccessActionEventArg object the raiser holds. A change made by a handler
''' reaches the raiser only through members of that object, and only if it exposes writable
''' ones. Turning this parameter into ByRef would change the delegate signature, and every
''' method bound to it with AddressOf would need the same change. Sender is typed Object and the
''' delegate places no constraint on it, so handlers must cast it and should check it for
''' Nothing before use.
''' </summary>
Public Delegate Sub QuavitoGatewayAccessActionEventHandler(ByVal Sender As Object, ByVal e As QuavitoGatewayAccessActionEventArg)

''' <summary>
''' The progress arguments are passed ByRef, unlike the other two callbacks. A handler may
''' assign a new QuavitoGatewayAccessProgressEventArgs object, or Nothing, to e. When the
''' raiser passes its own variable, that variable holds the replacement once the call returns.
''' When several handlers are attached to one multicast delegate, each receives the same
''' reference, so a later handler sees whatever an earlier one stored in e, and the raiser sees
''' only the final value. Changing this to ByVal would quietly stop that hand-back. Handlers
''' that assign to e would still compile but would only change their local copy. A raiser that
''' reads e after the call should be ready for it to have been replaced or set to Nothing.
''' Sender is typed Object, so handlers must cast it before use.
''' </summary>
Public Delegate Sub QuavitoGatewayAccessProgressEventHandler(ByVal Sender As Object, ByRef e As QuavitoGatewayAccessProgressEventArgs)

''' <summary>
''' The readiness callback uses the plain System.EventArgs type, so it carries no data of its
''' own and only signals that the access has completed. A handler that needs the outcome must
''' get it some other way, for example by casting Sender. The interface above exposes
''' QuavitoActionResultData, QuavitoHasException and QuavitoLastException for reading results
''' and errors. A raiser may pass EventArgs.Empty, so handlers should not rely on e being of a
''' derived type or carrying any payload.
''' </summary>
Public Delegate Sub QuavitoGatewayAccessReadyEventHandler(ByVal Sender As Object, ByVal e As EventArgs)
