/*
 * Session details whose connection time and host address are read-only from outside.
 */
using System;

namespace braraVio.DataConnect.Model
{
   public class WebSessionInfo : IWebSessionInfo
   {
      public DateTime ConnectedSince { get; private set; }
      public string CurrentCultureName { get; set; }

      public string UserHostAddress { get; private set; }
   }
}
