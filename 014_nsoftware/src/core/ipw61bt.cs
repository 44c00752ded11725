/*
 * Turns numeric error codes into message text for an error type derived from ipw61bn. When om is
 * null, da fills it on first use and caches it: codes 302 and 143 get their own text, and every
 * other code goes through the static table d. d is a plain switch over 0, 600–805, 900–946 and
 * 948–955. Any other code is passed to CSystem.FormatMessage.
 */
using System;
using nsoftware.core.j2cs;
namespace nsoftware.core
{
    internal class ipw61bt : ipw61bn
    {
        /// <summary>
        /// Leaves the message null, so da builds it from the code on first request.
        /// </summary>
        public ipw61bt(int code) : this(code, (ipw61s) null)
        {
        }

        public ipw61bt(int code, ipw61s message) : base(code, message)
        {
        }

        /// <summary>
        /// Builds the text lazily and caches it in om. Later calls return the same object without
        /// another lookup, and a message that is already set is returned unchanged.
        /// </summary>
        public override ipw61s da()
        {
            if (this.om == null)
            {
                // 302 and 143 are matched here before d is used. d has no entries for them, so
                // calling d directly with either code falls to its default.
                switch (this.ol)
                {
                    case 302: 
                        this.om = ipw61s.e("Entry already exists.");
                        break;
                    case 143: 
                        this.om = ipw61s.e("Busy performing current action.");
                        break;
                    default: 
                        // The cached text is the plain message with no code prefix; code 638, for
                        // example, stores The request has timed out.
                        this.om = ipw61s.e(d(this.ol));
                        break;
                }
            }

            return this.om;
        }
        
        /// <summary>
        /// Static lookup that needs no instance. An unlisted code is not an error: codes such as 1,
        /// 599, 806 or 947 are passed to CSystem.FormatMessage, and that call's result is returned
        /// as is.
        /// </summary>
        public static string d(int code)
        {
            string message;
            switch (code)
            {
                // 0 is the only code below 600 with its own text.
                case 0: 
                    message = "Success.";
                    break;
                // 600–620 cover port, buffer, device and route state. Each case is an exact match,
                // so 605 returns its own text while 599 goes to the default.
                case 600: 
                    message = "An operation is pending.";
                    break;
                case 601: 
                    message = "The port handle is invalid.";
                    break;
                case 602: 
                    message = "The port is already open.";
                    break;
                case 603: 
                    message = "Caller\'s buffer is too small.";
                    break;
                case 604: 
                    message = "Wrong information specified.";
                    break;
                case 605: 
                    message = "Cannot set port information.";
                    break;
                case 606: 
                    message = "The port is not connected.";
                    break;
                case 607: 
                    message = "The event is invalid.";
                    break;
                case 608: 
                    message = "The device does not exist.";
                    break;
                case 609: 
                    message = "The device type does not exist.";
                    break;
                case 610: 
                    message = "The buffer is invalid.";
                    break;
                case 611: 
                    message = "The route is not available.";
                    break;
                case 612: 
                    message = "The route is not allocated.";
                    break;
                case 613: 
                    message = "Invalid compression specified.";
                    break;
                case 614: 
                    message = "Out of buffers.";
                    break;
                case 615: 
                    message = "The port was not found.";
                    break;
                case 616: 
                    message = "An asynchronous request is pending.";
                    break;
                case 617: 
                    message = "The port or device is already disconnecting.";
                    break;
                case 618: 
                    message = "The port is not open.";
                    break;
                case 619: 
                    message = "The port is disconnected.";
                    break;
                case 620: 
                    message = "There are no endpoints.";
                    break;
                // 621–625 form a run about the phone book file and its entries, so callers can
                // test a range to tell phone book problems apart.
                case 621: 
                    message = "Cannot open the phone book file.";
                    break;
                case 622: 
                    message = "Cannot load the phone book file.";
                    break;
                case 623: 
                    message = "Cannot find the phone book entry.";
                    break;
                case 624: 
                    message = "Cannot write the phone book file.";
                    break;
                case 625: 
                    message = "Invalid information found in the phone book.";
                    break;
                case 626: 
                    message = "Cannot load a string.";
                    break;
                case 627: 
                    message = "Cannot find key.";
                    break;
                // 628–631 say what ended the port, so a remote, hardware or user disconnect can be
                // told apart by code alone.
                case 628: 
                    message = "The port was disconnected.";
                    break;
                case 629: 
                    message = "The port was disconnected by the remote machine.";
                    break;
                case 630: 
                    message = "The port was disconnected due to hardware failure.";
                    break;
                case 631: 
                    message = "The port was disconnected by the user.";
                    break;
                case 632: 
                    message = "The structure size is incorrect.";
                    break;
                case 633: 
                    message = "The port is already in use or is not configured for Remote Access dialout.";
                    break;
                case 634: 
                    message = "Cannot register your computer on the remote network.";
                    break;
                case 635: 
                    message = "Unknown error.";
                    break;
                case 636: 
                    message = "The wrong device is attached to the port.";
                    break;
                case 637: 
                    message = "The string could not be converted.";
                    break;
                case 638: 
                    message = "The request has timed out.";
                    break;
                case 639: 
                    message = "No asynchronous net available.";
                    break;
                case 640: 
                    message = "A NetBIOS error has occurred.";
                    break;
                case 641: 
                    message = "The server cannot allocate NetBIOS resources needed to support the client.";
                    break;
                case 642: 
                    message = "One of your NetBIOS names is already registered on the remote network.";
                    break;
                case 643: 
                    message = "A network adapter at the server failed.";
                    break;
                case 644: 
                    message = "You will not receive network message popups.";
                    break;
                case 645: 
                    message = "Internal authentication error.";
                    break;
                // 646–649 report restrictions on the account itself rather than failures of the
                // line.
                case 646: 
                    message = "The account is not permitted to log on at this time of day.";
                    break;
                case 647: 
                    message = "The account is disabled.";
                    break;
                case 648: 
                    message = "The password has expired.";
                    break;
                case 649: 
                    message = "The account does not have Remote Access permission.";
                    break;
                case 650: 
                    message = "The Remote Access server is not responding.";
                    break;
                case 651: 
                    message = "Your modem (or other connecting device) has reported an error.";
                    break;
                case 652: 
                    message = "Unrecognized response from the device.";
                    break;
                // 653–663 describe problems in the device .INF file section, and 667–675 problems
                // reading the media .INI file.
                case 653: 
                    message = "A macro required by the device was not found in the device .INF file section.";
                    break;
                case 654: 
                    message = "A command or response in the device .INF file section refers to an undefined macro";
                    break;
                case 655: 
                    message = "The <message> macro was not found in the device .INF file section.";
                    break;
                case 656: 
                    message = "The <defaultoff> macro in the device .INF file section contains an undefined macro";
                    break;
                case 657: 
                    message = "The device .INF file could not be opened.";
                    break;
                case 658: 
                    message = "The device name in the device .INF or media .INI file is too long.";
                    break;
                case 659: 
                    message = "The media .INI file refers to an unknown device name.";
                    break;
                case 660: 
                    message = "The device .INF file contains no responses for the command.";
                    break;
                case 661: 
                    message = "The device .INF file is missing a command.";
                    break;
                case 662: 
                    message = "Attempted to set a macro not listed in device .INF file section.";
                    break;
                case 663: 
                    message = "The media .INI file refers to an unknown device type.";
                    break;
                case 664: 
                    message = "Cannot allocate memory.";
                    break;
                case 665: 
                    message = "The port is not configured for Remote Access.";
                    break;
                case 666: 
                    message = "Your modem (or other connecting device) is not functioning.";
                    break;
                case 667: 
                    message = "Cannot read the media .INI file.";
                    break;
                case 668: 
                    message = "The connection dropped.";
                    break;
                case 669: 
                    message = "The usage parameter in the media .INI file is invalid.";
                    break;
                case 670: 
                    message = "Cannot read the section name from the media .INI file.";
                    break;
                case 671: 
                    message = "Cannot read the device type from the media .INI file.";
                    break;
                case 672: 
                    message = "Cannot read the device name from the media .INI file.";
                    break;
                case 673: 
                    message = "Cannot read the usage from the media .INI file.";
                    break;
                case 674: 
                    message = "Cannot read the maximum connection BPS rate from the media .INI file.";
                    break;
                case 675: 
                    message = "Cannot read the maximum carrier BPS rate from the media .INI file.";
                    break;
                // 676–680 are dial outcomes such as busy, no answer or no dial tone; their text
                // reads as a line state rather than a fault.
                case 676: 
                    message = "The line is busy.";
                    break;
                case 677: 
                    message = "A person answered instead of a modem.";
                    break;
                case 678: 
                    message = "There is no answer.";
                    break;
                case 679: 
                    message = "Cannot detect carrier.";
                    break;
                case 680: 
                    message = "There is no dial tone.";
                    break;
                case 681: 
                    message = "General error reported by device.";
                    break;
                // 682–697 and 703–706 return upper-case identifier-style text exactly as written,
                // with no conversion to a sentence.
                case 682: 
                    message = "ERROR WRITING SECTIONNAME";
                    break;
                case 683: 
                    message = "ERROR WRITING DEVICETYPE";
                    break;
                case 684: 
                    message = "ERROR WRITING DEVICENAME";
                    break;
                case 685: 
                    message = "ERROR WRITING MAXCONNECTBPS";
                    break;
                case 686: 
                    message = "ERROR WRITING MAXCARRIERBPS";
                    break;
                case 687: 
                    message = "ERROR WRITING USAGE";
                    break;
                case 688: 
                    message = "ERROR WRITING DEFAULTOFF";
                    break;
                case 689: 
                    message = "ERROR READING DEFAULTOFF";
                    break;
                case 690: 
                    message = "ERROR EMPTY INI FILE";
                    break;
                case 691: 
                    message = "Access denied because username and/or password is invalid on the domain.";
                    break;
                case 692: 
                    message = "Hardware failure in port or attached device.";
                    break;
                case 693: 
                    message = "ERROR NOT BINARY MACRO";
                    break;
                case 694: 
                    message = "ERROR DCB NOT FOUND";
                    break;
                case 695: 
                    message = "ERROR STATE MACHINES NOT STARTED";
                    break;
                case 696: 
                    message = "ERROR STATE MACHINES ALREADY STARTED";
                    break;
                case 697: 
                    message = "ERROR PARTIAL RESPONSE LOOPING";
                    break;
                case 698: 
                    message = "A response keyname in the device .INF file is not in the expected format.";
                    break;
                case 699: 
                    message = "The device response caused buffer overflow.";
                    break;
                case 700: 
                    message = "The expanded command in the device .INF file is too long.";
                    break;
                case 701: 
                    message = "The device moved to a BPS rate not supported by the COM driver.";
                    break;
                case 702: 
                    message = "Device response received when none expected.";
                    break;
                case 703: 
                    message = "ERROR INTERACTIVE MODE";
                    break;
                // 691 and 924 share wording; the first concerns the local account and the second
                // the remote peer.
                case 704: 
                    message = "ERROR BAD CALLBACK NUMBER";
                    break;
                case 705: 
                    message = "ERROR INVALID AUTH STATE";
                    break;
                case 706: 
                    message = "ERROR WRITING INITBPS";
                    break;
                case 707: 
                    message = "X.25 diagnostic indication.";
                    break;
                case 708: 
                    message = "The account has expired.";
                    break;
                case 709: 
                    message = "Error changing password on domain.";
                    break;
                case 710: 
                    message = "Serial overrun errors were detected while communicating with your modem.";
                    break;
                case 711: 
                    message = "RasMan initialization failure. Check the event log.";
                    break;
                case 712: 
                    message = "Biplex port is initializing. Wait a few seconds and redial.";
                    break;
                case 713: 
                    message = "No active ISDN lines are available.";
                    break;
                case 714: 
                    message = "Not enough ISDN channels are available to make the call.";
                    break;
                case 715: 
                    message = "Too many errors occurred because of poor phone line quality.";
                    break;
                case 716: 
                    message = "The Remote Access IP configuration is unusable.";
                    break;
                case 717: 
                    message = "No IP addresses are available in the static pool of Remote Access IP addresses.";
                    break;
                // 718–722 and 732–736 concern PPP negotiation and the control protocols it runs.
                case 718: 
                    message = "PPP timeout.";
                    break;
                case 719: 
                    message = "PPP terminated by remote machine.";
                    break;
                case 720: 
                    message = "No PPP control protocols configured.";
                    break;
                case 721: 
                    message = "Remote PPP peer is not responding.";
                    break;
                case 722: 
                    message = "The PPP packet is invalid.";
                    break;
                case 723: 
                    message = "The phone number, including prefix and suffix, is too long.";
                    break;
                // 724–726 are specific to the IPX protocol and the router setup it needs.
                case 724: 
                    message = "The IPX protocol cannot dial-out on the port because the computer is an IPX router.";
                    break;
                case 725: 
                    message = "The IPX protocol cannot dial-in on the port because the IPX router is not installed.";
                    break;
                case 726: 
                    message = "The IPX protocol cannot be used for dial-out on more than one port at a time.";
                    break;
                case 727: 
                    message = "Cannot access TCPCFG.DLL.";
                    break;
                case 728: 
                    message = "Cannot find an IP adapter bound to Remote Access.";
                    break;
                case 729: 
                    message = "SLIP cannot be used unless the IP protocol is installed.";
                    break;
                case 730: 
                    message = "Computer registration is not complete.";
                    break;
                case 731: 
                    message = "The protocol is not configured.";
                    break;
                case 732: 
                    message = "The PPP negotiation is not converging.";
                    break;
                case 733: 
                    message = "The PPP control protocol for this network protocol is not available on the server.";
                    break;
                case 734: 
                    message = "The PPP link control protocol terminated..";
                    break;
                case 735: 
                    message = "The requested address was rejected by the server..";
                    break;
                case 736: 
                    message = "The remote computer terminated the control protocol.";
                    break;
                case 737: 
                    message = "Loopback detected..";
                    break;
                case 738: 
                    message = "The server did not assign an address.";
                    break;
                case 739: 
                    message = "The remote server cannot use the Windows NT encrypted password.";
                    break;
                case 740: 
                    message = "The TAPI devices configured for Remote Access failed to initialize or were not installed correctly.";
                    break;
                case 741: 
                    // 741–743 separate local support, remote support and a remote requirement for
                    // encryption.
                    message = "The local computer does not support encryption.";
                    break;
                case 742: 
                    message = "The remote server does not support encryption.";
                    break;
                case 743: 
                    message = "The remote server requires encryption.";
                    break;
                case 744: 
                    message = "Cannot use the IPX net number assigned by the remote server. Check the event log.";
                    break;
                // 745–750 return underscore-style constant names verbatim instead of sentences.
                case 745: 
                    message = "ERROR_INVALID_SMM";
                    break;
                case 746: 
                    message = "ERROR_SMM_UNINITIALIZED";
                    break;
                case 747: 
                    message = "ERROR_NO_MAC_FOR_PORT";
                    break;
                case 748: 
                    message = "ERROR_SMM_TIMEOUT";
                    break;
                case 749: 
                    message = "ERROR_BAD_PHONE_NUMBER";
                    break;
                case 750: 
                    message = "ERROR_WRONG_MODULE";
                    break;
                case 751: 
                    message = "The callback number contains an invalid character. Only the following 18 characters are allowed: 0 to 9, T, P, W, (, ), -, @, and space";
                    break;
                case 752: 
                    message = "A syntax error was encountered while processing a script.";
                    break;
                case 753: 
                    message = "The connection could not be disconnected because it was created by the multi-protocol router.";
                    break;
                case 754: 
                    message = "The system could not find the multi-link bundle.";
                    break;
                case 755: 
                    message = "The system cannot perform automated dial because this connection has a custom dialer specified.";
                    break;
                case 756: 
                    message = "This connection is already being dialed.";
                    break;
                case 757: 
                    message = "Remote Access Services could not be started automatically. Additional information is provided in the event log.";
                    break;
                // 758–767, 782–783 and 799 concern enabling connection sharing and the LAN setup
                // it depends on.
                case 758: 
                    message = "Internet Connection Sharing is already enabled on the connection.";
                    break;
                case 759: 
                    message = "An error occurred while the existing Internet Connection Sharing settings were being changed.";
                    break;
                case 760: 
                    message = "An error occurred while routing capabilities were being enabled.";
                    break;
                case 761: 
                    message = "An error occurred while Internet Connection Sharing was being enabled for the connection.";
                    break;
                case 762: 
                    message = "An error occurred while the local network was being configured for sharing.";
                    break;
                case 763: 
                    message = "Internet Connection Sharing cannot be enabled. There is more than one LAN connection other than the connection to be shared.";
                    break;
                case 764: 
                    message = "No smart card reader is installed.";
                    break;
                case 765: 
                    message = "Internet Connection Sharing cannot be enabled. A LAN connection is already configured with the IP address that is required for automatic IP addressing.";
                    break;
                case 766: 
                    message = "A certificate could not be found. Connections that use the L2TP protocol over IPSec require the installation of a machine certificate, also known as a computer certificate.";
                    break;
                case 767: 
                    message = "Internet Connection Sharing cannot be enabled. The LAN connection selected as the private network has more than one IP address configured. Please reconfigure the LAN connection with a single IP address before enabling Internet Connection Sharing.";
                    break;
                case 768: 
                    message = "The connection attempt failed because of failure to encrypt data.";
                    break;
                case 769: 
                    message = "The specified destination is not reachable.";
                    break;
                case 770: 
                    message = "The remote computer rejected the connection attempt.";
                    break;
                case 771: 
                    message = "The connection attempt failed because the network is busy.";
                    break;
                case 772: 
                    message = "The remote computer\'s network hardware is incompatible with the type of call requested.";
                    break;
                case 773: 
                    message = "The connection attempt failed because the destination number has changed.";
                    break;
                case 774: 
                    message = "The connection attempt failed because of a temporary failure. Try connecting again.";
                    break;
                case 775: 
                    message = "The call was blocked by the remote computer.";
                    break;
                case 776: 
                    message = "The call could not be connected because the remote computer has invoked the Do Not Disturb feature.";
                    break;
                case 777: 
                    message = "The connection attempt failed because the modem (or other connecting device on the remote computer is out of order.";
                    break;
                case 778: 
                    message = "It was not possible to verify the identity of the server.";
                    break;
                case 779: 
                    message = "To dial out using this connection you must use a smart card.";
                    break;
                case 780: 
                    message = "An attempted function is not valid for this connection.";
                    break;
                case 781: 
                    message = "The connection requires a certificate, and no valid certificate was found. For further assistance, click More Info or search Help and Support Center for this error number.";
                    break;
                case 782: 
                    message = "Internet Connection Sharing (ICS and Internet Connection Firewall (ICF cannot be enabled because Routing and Remote Access has been enabled on this computer. To enable ICS or ICF, first disable Routing and Remote Access. For more information about Routing and Remote Access, ICS, or ICF, see Help and Support.";
                    break;
                case 783: 
                    message = "Internet Connection Sharing cannot be enabled. The LAN connection selected as the private network is either not present, or is disconnected from the network. Please ensure that the LAN adapter is connected before enabling Internet Connection Sharing.";
                    break;
                case 784: 
                    message = "You cannot dial using this connection at logon time, because it is configured to use a user name different than the one on the smart card. If you want to use it at logon time, you must configure it to use the user name on the smart card.";
                    break;
                case 785: 
                    message = "You cannot dial using this connection at logon time, because it is not configured to use a smart card. If you want to use it at logon time, you must edit the properties of this connection so that it uses a smart card.";
                    break;
                case 786: 
                    message = "The L2TP connection attempt failed because there is no valid machine certificate on your computer for security authentication.";
                    break;
                // 786–793 are L2TP failures, each naming the step in the security exchange that
                // failed.
                case 787: 
                    message = "The L2TP connection attempt failed because the security layer could not authenticate the remote computer.";
                    break;
                case 788: 
                    message = "The L2TP connection attempt failed because the security layer could not negotiate compatible parameters with the remote computer.";
                    break;
                case 789: 
                    message = "The L2TP connection attempt failed because the security layer encountered a processing error during initial negotiations with the remote computer.";
                    break;
                case 790: 
                    message = "The L2TP connection attempt failed because certificate validation on the remote computer failed.";
                    break;
                case 791: 
                    message = "The L2TP connection attempt failed because security policy for the connection was not found.";
                    break;
                case 792: 
                    message = "The L2TP connection attempt failed because security negotiation timed out.";
                    break;
                case 793: 
                    message = "The L2TP connection attempt failed because an error occurred while negotiating security.";
                    break;
                // 794–796 concern RADIUS attributes set for the user, while 938–939 and 949–955
                // concern RADIUS servers and their packets.
                case 794: 
                    message = "The Framed Protocol RADIUS attribute for this user is not PPP.";
                    break;
                case 795: 
                    message = "The Tunnel Type RADIUS attribute for this user is not correct.";
                    break;
                case 796: 
                    message = "The Service Type RADIUS attribute for this user is neither Framed nor Callback Framed.";
                    break;
                case 797: 
                    message = "A connection to the remote computer could not be established because the modem was not found or was busy. For further assistance, click More Info or search Help and Support Center for this error number.";
                    break;
                case 798: 
                    message = "A certificate could not be found that can be used with this Extensible Authentication Protocol.";
                    break;
                case 799: 
                    message = "Internet Connection Sharing (ICS cannot be enabled due to an IP address conflict on the network. ICS requires the host be configured to use 192.168.0.1. Please ensure that no other client on the network is configured to use 192.168.0.1.";
                    break;
                case 800: 
                    message = "Unable to establish the VPN connection. The VPN server may be unreachable, or security parameters may not be configured properly for this connection.";
                    break;
                case 801: 
                    message = "This connection is configured to validate the identity of the access server, but Windows cannot verify the digital certificate sent by the server.";
                    break;
                case 802: 
                    message = "The card supplied was not recognized. Please check that the card is inserted correctly, and fits tightly.";
                    break;
                case 803: 
                    message = "The PEAP configuration stored in the session cookie does not match the current session configuration.";
                    break;
                case 804: 
                    message = "The PEAP identity stored in the session cookie does not match the current identity.";
                    break;
                case 805: 
                    message = "You cannot dial using this connection at logon time, because it is configured to use logged on user\'s credentials.";
                    break;
                // 900–937 concern the router and demand-dial interfaces. Codes 806–899 have no
                // case and reach the default.
                case 900: 
                    message = "The router is not running.";
                    break;
                case 901: 
                    message = "The interface is already connected.";
                    break;
                case 902: 
                    message = "The specified protocol identifier is not known to the router.";
                    break;
                case 903: 
                    message = "The Demand-dial Interface Manager is not running.";
                    break;
                case 904: 
                    message = "An interface with this name is already registered with the router.";
                    break;
                case 905: 
                    message = "An interface with this name is not registered with the router.";
                    break;
                case 906: 
                    message = "The interface is not connected.";
                    break;
                case 907: 
                    message = "The specified protocol is stopping.";
                    break;
                case 908: 
                    message = "The interface is connected and hence cannot be deleted.";
                    break;
                case 909: 
                    message = "The interface credentials have not been set.";
                    break;
                case 910: 
                    message = "This interface is already in the process of connecting.";
                    break;
                case 911: 
                    message = "An update of routing information on this interface is already in progress.";
                    break;
                case 912: 
                    message = "The interface configuration in invalid. There is already another interface that is connected to the same interface on the remote router.";
                    break;
                case 913: 
                    message = "A Remote Access Client attempted to connect over a port that was reserved for Routers only.";
                    break;
                case 914: 
                    message = "A Demand Dial Router attempted to connect over a port that was reserved for Remote Access Clients only.";
                    break;
                case 915: 
                    message = "The client interface with this name already exists and is currently connected.";
                    break;
                case 916: 
                    message = "The interface is in a disabled state.";
                    break;
                case 917: 
                    message = "The authentication protocol was rejected by the remote peer.";
                    break;
                case 918: 
                    message = "There are no authentication protocols available for use.";
                    break;
                case 919: 
                    message = "The remote computer refused to be authenticated using the configured authentication protocol. The line has been disconnected.";
                    break;
                case 920: 
                    message = "The remote account does not have Remote Access permission.";
                    break;
                case 921: 
                    message = "The remote account has expired.";
                    break;
                case 922: 
                    message = "The remote account is disabled.";
                    break;
                case 923: 
                    message = "The remote account is not permitted to logon at this time of day.";
                    break;
                case 924: 
                    message = "Access was denied to the remote peer because username and/or password is invalid on the domain.";
                    break;
                case 925: 
                    message = "There are no routing enabled ports available for use by this demand dial interface.";
                    break;
                case 926: 
                    message = "The port has been disconnected due to inactivity.";
                    break;
                case 927: 
                    message = "The interface is not reachable at this time.";
                    break;
                case 928: 
                    message = "The Demand Dial service is in a paused state.";
                    break;
                case 929: 
                    message = "The interface has been disconnected by the administrator.";
                    break;
                case 930: 
                    message = "The authentication server did not respond to authentication requests in a timely fashion.";
                    break;
                case 931: 
                    message = "The maximum number of ports allowed for use in the multilinked connection has been reached.";
                    break;
                case 932: 
                    message = "The connection time limit for the user has been reached.";
                    break;
                case 933: 
                    message = "The maximum limit on the number of LAN interfaces supported has been reached.";
                    break;
                case 934: 
                    message = "The maximum limit on the number of Demand Dial interfaces supported has been reached.";
                    break;
                case 935: 
                    message = "The maximum limit on the number of Remote Access clients supported has been reached.";
                    break;
                case 936: 
                    message = "The port has been disconnected due to the BAP policy.";
                    break;
                case 937: 
                    message = "Because another connection of your type is in use, the incoming connection cannot accept your connection request.";
                    break;
                case 938: 
                    message = "No RADIUS servers were located on the network.";
                    break;
                case 939: 
                    message = "An invalid response was received from the RADIUS authentication server. Make sure that the case sensitive secret password for the RADIUS server is set correctly.";
                    break;
                case 940: 
                    message = "You do not have permission to connect at this time.";
                    break;
                case 941: 
                    message = "You do not have permission to connect using the current device type.";
                    break;
                case 942: 
                    message = "You do not have permission to connect using the selected authentication protocol.";
                    break;
                case 943: 
                    message = "BAP is required for this user.";
                    break;
                case 944: 
                    message = "The interface is not allowed to connect at this time.";
                    break;
                case 945: 
                    message = "The saved router configuration is incompatible with the current router.";
                    break;
                case 946: 
                    message = "RemoteAccess has detected older format user accounts that will not be migrated automatically. To migrate these manually, run XXXX.";
                    break;
                // 947 has no case, so it goes to the default between 946 and 948.
                case 948: 
                    message = "The transport is already installed with the router.";
                    break;
                case 949: 
                    message = "Received invalid signature length in packet from RADIUS server.";
                    break;
                case 950: 
                    message = "Received invalid signature in packet from RADIUS server.";
                    break;
                case 951: 
                    message = "Did not receive signature along with EAPMessage from RADIUS server.";
                    break;
                case 952: 
                    message = "Received packet with invalid length or Id from RADIUS server.";
                    break;
                case 953: 
                    message = "Received packet with attribute with invalid length from RADIUS server.";
                    break;
                case 954: 
                    message = "Received invalid packet from RADIUS server.";
                    break;
                case 955: 
                    message = "Authenticator does not match in packet from RADIUS server.";
                    break;
                // Every code not listed above, negative codes included, ends here, and whatever
                // CSystem.FormatMessage returns becomes the message.
                default: 
                    message = nsoftware.Sys.Internal.Private.CSystem.FormatMessage(code);
                    break;
            }

            return message;
        }
    }
}
