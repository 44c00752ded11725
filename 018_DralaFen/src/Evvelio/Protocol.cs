/*
 * Decodes one received information block by its type and raises the matching event with that
 * block's data. Subscribers learn the device ID, serial number, cell count, key states or dot data
 * this way. Each handler is checked for null before it is raised, so a block with no subscriber is
 * dropped silently. No state is kept between calls, and one block in gives at most one event out.
 */
using System;
using System.Text;

namespace DralaFen.Evvelio
{
    /// <summary>
    /// The protocol of the communication with the monitor.
    /// </summary>
    class Protocol
    {
        public event Action<String> DeviceIDReceived;
        public event Action<Int32> CellCountReceived;
        public event Action<String> SerialNumberReceived;
        public event Action<Byte[]> BrailleKeysReceived;
        public event Action<Byte> DisplayKeysReceived;
        public event Action<Byte> JoystickReceived;
        public event Action<Byte> SensorKeysReceived;
        public event Action<Byte[]> DotsReceived;

        public Protocol()
        {
        }

        /// <summary>
        /// A null block throws ArgumentNullException. The single-byte cases read Data[0] only when
        /// a subscriber is attached, so an empty data list fails only then.
        /// </summary>
        public void DecodeInfoBlock(InfoBlock it)
        {
            if (it == null)
            {
                throw new ArgumentNullException();
            }

            switch (it.Id)
            {
                case InfoBlock.InfoType.CELL_CNT:
                    {
                        if (CellCountReceived != null)
                        {
                            // The count is the first data byte widened to Int32, so it ranges from
                            // 0 to 255, and any later bytes are ignored.
                            CellCountReceived(it.Data[0]);
                        }
                        return;
                    }

                // Text output blocks raise no event here.
                case InfoBlock.InfoType.TEXT_OUT:
                    break;

                case InfoBlock.InfoType.DOTS_OUT:
                    if (DotsReceived != null)
                    {
                        // Subscribers get an array holding all the data bytes, produced by
                        // ToArray.
                        DotsReceived(it.Data.ToArray());
                    }
                    break;

                case InfoBlock.InfoType.DISP_KEYS:
                    {
                        if (DisplayKeysReceived != null)
                        {
                            DisplayKeysReceived(it.Data[0]);
                        }
                        return;
                    }
                    

                case InfoBlock.InfoType.SENS_KEYS:
                    {
                        if (SensorKeysReceived != null)
                        {
                            SensorKeysReceived(it.Data[0]);
                        }
                        return;
                    }
                    
                case InfoBlock.InfoType.DEV_ID:
                    {
                        // Decodes every data byte as ASCII, so bytes above 0x7F come out as '?'.
                        String deviceID = Encoding.ASCII.GetString(it.Data.ToArray(), 0, it.Data.Count);

                        if (DeviceIDReceived != null)
                        {
                            DeviceIDReceived(deviceID);
                        }
                        break;
                    }
                    
                case InfoBlock.InfoType.SER_NO:
                    {
                        // Capacity comes from the block's Length field, but the loop appends one
                        // char per data byte. Convert.ToChar maps each byte value directly, for
                        // example 0x41 to 'A', with no ASCII limit.
                        StringBuilder serialNumber = new StringBuilder(it.Length);

                        for (int i = 0; i < it.Data.Count; ++i)
                        {
                            serialNumber.Append(Convert.ToChar(it.Data[i]));
                        }

                        if (SerialNumberReceived != null)
                        {
                            SerialNumberReceived(serialNumber.ToString());
                        }
                        break;
                    }

                case InfoBlock.InfoType.BRL_KEYS:
                    {
                        // Only the first two data bytes are copied into the key state array. With
                        // fewer than two bytes these reads fail even when no one subscribes.
                        Byte[] BRL_KeyState = new Byte[2] { it.Data[0], it.Data[1] };
                        
                        if (BrailleKeysReceived != null)
                        {
                            BrailleKeysReceived(BRL_KeyState);
                        }
                        return;
                    }
                    

                case InfoBlock.InfoType.JOY_KEYS:
                    {
                        if (JoystickReceived != null)
                        {
                            JoystickReceived(it.Data[0]);
                        }
                        return;
                    }
                    
                // Block types with no case here are ignored.
                default:
                    {
                        return;
                    }
            }
        }
    }
}
