/*
 * Wraps one accepted socket connection for its owning server. It records the peer's address and
 * port when constructed, and forwards each connection callback to the owner tagged with this
 * connection's id, so the owner can tell connections apart.
 */
namespace nsoftware.core {
  using nsoftware.core.j2cs;

  internal class ipw61bk : ipw61a9 {
    private ipw61av server;
    private int connectionId;
    private string remoteHost;
    private int remotePort;
    internal bool e = false;

	internal ipw61bk(int id, System.Net.Sockets.Socket socket, ipw61av owner) : 
			base(new ipw61b6(owner.s), socket, owner.s) {
		server = owner;
		connectionId = id;
		// Peer address and port are captured once here, so f6 and f7 read cached fields and never
		// touch the socket again.
		remoteHost = ((System.Net.IPEndPoint)socket.RemoteEndPoint).Address.ToString();
		remotePort = ((System.Net.IPEndPoint)socket.RemoteEndPoint).Port;
	}

	public ipw61s f6() {
		ipw61s result = ipw61s.e(remoteHost);
		return result;
	}

	public int f7() {
		int result = remotePort;
		return result;
	}

	public override void a3() {
		server.c2(connectionId);
	}

	public override void cz(byte[] data, bool endOfLine) {
		server.j6(connectionId, data, endOfLine);
	}

	public override void dc(int code, ipw61s message) {
		server.i9(connectionId, code, message);
	}

	public override void dd(int code, ipw61s message) {
		server.i8(connectionId, code, message);
	}

	public override void de(ipw61bn error) {
		server.j3(connectionId, error);
	}

}
}
