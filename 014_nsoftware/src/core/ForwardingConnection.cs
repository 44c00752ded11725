/*
 * Adapts an ipw61cl socket connection so that its overridden callbacks reach the ipw61a9 component
 * given at construction. The constructor hands component, socket and state to the base and keeps
 * the component as owner. Each override passes its arguments unchanged to one owner method.
 */
using System;

#pragma warning disable 168
#pragma warning disable 162
#pragma warning disable 219
#pragma warning disable 1591

namespace nsoftware.core {

   internal class ForwardingConnection : ipw61cl
   {
      private ipw61a9 owner;
      public ForwardingConnection(ipw61a9 component, System.Net.Sockets.Socket socket, Object state) : base(component, socket, state)
      {
         owner = component;
      }
      public override void @as(ipw61bn item) {
         owner.m(item);
      }
      public override void at(ipw61bn item) {
         owner.l(item);
      }
      public override void au(byte[] buffer, bool flag) {
         owner.iu(buffer, flag);
      }
      public override void av(ipw61bn item) {
         owner.j(item);
      }
      public override void aw() {
         owner.g8();
      }
      public override void ax(int code, byte[] certificate) {
         owner.ac(code, certificate);
      }
   }
}
