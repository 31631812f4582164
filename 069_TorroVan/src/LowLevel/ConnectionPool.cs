using System;
using System.Collections;
using System.Threading;

namespace TorroVan.LowLevel
{
    /// <summary>
    /// Handle pools of connection
    /// </summary>
    public class ConnectionPool
    {
        //number of max connections in this pool
        private int MaxConnections;

        //connections timeout
        private TimeSpan TimeOut;

        //current number of connections
        private int CurConnections;

        //host stuff
        private string Host;
        private int Port;

        //list of free connections
        private ArrayList FreeList;

        //list of reserved connections
        private ArrayList ReservedList;

        /// <summary>
        /// Contructor of connection pool
        /// </summary>
        /// <param name="host"> Host to which the pool is dedicated</param>
        /// <param name="port"> port used by the host</param>
        /// <param name="maxConnections"> maximum number of sockets to open</param>
        /// <param name="timeOut">Socket closed after this limit of time of inactivity</param>
        public ConnectionPool(string host, int port, int maxConnections, TimeSpan timeOut)
        {
            this.Host = host;
            this.Port = port;
            this.MaxConnections = maxConnections;
            this.TimeOut = timeOut;
            this.CurConnections = 0;
            this.FreeList = new ArrayList();
            this.ReservedList = new ArrayList();
        }

        //create new dedicated connection to this connection pool
        public Connection GetNewConnection()
        {
            return new ConnectionPooled(this);
        }





        //internal stuffs that can't be called fro outside

        /// <summary>
        /// Look for a free connection, and reserved it with the session
        /// information provided
        /// </summary>
        /// <param name="si"> Valid() session information to attach</param>
        /// <returns>reserved connection</returns>
        internal ConnectionDirect ReserveConnection(SessionInformation si)
        {
            ConnectionDirect connection = null;

            // Expired free connections are closed first, so they are neither handed out nor
            // counted against MaxConnections.
            LetsKillZombies();

            lock (this)
            {
                // Loops until a matching free connection is returned, a slot for a new one is
                // claimed, or a free one is closed to make room and the search runs again.
                while (true)
                {
                    // i is advanced by hand because RemoveAt shifts later entries down into the
                    // current index.
                    for (int i = 0; i < FreeList.Count; )
                    {
                        connection = (ConnectionDirect)FreeList[i];
                        //found a connection that fit in session information
                        if (si.Equals(connection.GetSessionInformation()))
                        {
                            // Taken off the free list before the liveness check, so a dead match
                            // is dropped either way.
                            FreeList.RemoveAt(i);

                            //check that this connection is always alive
                            if (!connection.IsActive())
                            {
                                //dead connection: close it, update the counter and check the next
                                connection.Close();
                                this.CurConnections--;
                                continue;
                            }

                            //we add it to the reserved list
                            ReservedList.Add(connection);

                            //return it
                            return connection;
                        }
                        i++;
                    }

                    //didn't found a suitable connection           

                    //can we create a new one
                    if (MaxConnections <= 0 || CurConnections < MaxConnections)
                    {
                        //yes
                        this.CurConnections++;
                        // CurConnections was raised under the lock before the connection exists,
                        // reserving the slot so other threads cannot pass the limit while this one
                        // connects outside the lock. A MaxConnections of zero or less means no
                        // limit.
                        break;
                    }
                    else
                    {
                        //Max connections reached
                        //try to open add a new connection 
                        //by destroying the last used
                        if (this.FreeList.Count > 0)
                        {
                            // Take the last connection that is in the free list, (last recently used).
                            connection = (ConnectionDirect)FreeList[FreeList.Count - 1];
                            // ReleaseConnection inserts at index 0, so the last entry is the least
                            // recently released one. Example: max 4, 4 open, no match and 2 free:
                            // the older free one is closed and the search retries.
                            FreeList.RemoveAt(FreeList.Count - 1);

                            //close it
                            connection.Close();

                            //update the counter
                            this.CurConnections--;
                        }
                        else
                        {
                            //wait for a connection to be released;
                            //maybe we have death connections in FreeList
                            //maybe we need to wait for a release connexion
                            Monitor.Wait(this);
                        }
                    }
                }

            }

            //the new connection created perform several operations, we do it before taking the lock
            //to allow other threads to pass
            try
            {
                //create a fresh connection
                connection = new ConnectionDirect(this.Host, this.Port);

                // Added to the reserved list before login, so ReleaseConnection accepts it.
                lock (this)
                {
                    this.ReservedList.Add(connection);
                }
            }
            catch (Exception ex)
            {
                if (connection != null) { connection.Close(); }
                // The slot reserved above is given back when opening the socket fails.
                lock (this) { this.CurConnections--; Monitor.PulseAll(this); }
                throw ex;
            }

            // An anonymous session gets a bare connection with no login.
            if (!si.IsAnonymous())
            {
                //log the connection with sessionInformations
                try { connection.LoginFromSessionInformation(si); }
                //if error, close connection and update CurConnections value
                catch (Exception ex)
                {

                    // A failed login closes the connection and gives its slot back before
                    // rethrowing.
                    connection.Close();
                    lock (this) { this.CurConnections--; Monitor.PulseAll(this); }
                    throw ex;
                }
            }

            //return the new connection
            return connection;
        }

        /// <summary>
        /// This method has to be called to release a connection as it was borrowed
        /// using ReserveConnection. This function MUST be called from a user
        /// controled 'finally' to ensure that connection will be released
        /// </summary>
        /// <exception cref="ClientError"> Connection unknown to the pool</exception>
        /// <param name="connection"> connection to release</param>
        internal void ReleaseConnection(ConnectionDirect connection)
        {
            // The lock must be held for the PulseAll below, which wakes every thread waiting in
            // ReserveConnection for a free connection.
            lock (this)
            {
                int index = this.ReservedList.IndexOf(connection);

                // remove it in current reserved connection and set it free
                if (index == -1)
                {
                    //shouldn't append
                    throw new ClientError("Trying to release an unknown connection");
                }
                else
                {
                    ReservedList.RemoveAt(index);
                    // Inserting at the front keeps the free list ordered from most to least
                    // recently released.
                    FreeList.Insert(0, connection);
                }

                //wake up because connection is released
                Monitor.PulseAll(this);

                //close the expired connections
                LetsKillZombies();
            }
        }


        /// <summary>
        /// Close the free connections that were not used
        /// during the timeout of the pool
        /// </summary>
        private void LetsKillZombies()
        {
            // The lock is reentrant, so calling this from ReleaseConnection while already holding
            // it is allowed.
            lock (this)
            {
                // Example: a 5 minute timeout at 10:00 gives killTime 9:55; free connections last
                // used before 9:55 are closed.
                DateTime killTime = DateTime.Now.Subtract(TimeOut);
                // we need to close the timeouted connection
                // expired connection are those with lestUsage<killtime
                for (int i = 0; i < FreeList.Count; )
                {
                    ConnectionDirect connection = (ConnectionDirect)FreeList[i];
                    if (connection.GetLastUsageDateTime() < killTime)
                    {

                        connection.Close();
                        // Not advancing i after RemoveAt keeps the next entry from being skipped.
                        FreeList.RemoveAt(i);

                        //update our counter
                        --CurConnections;
                    }
                    else
                    {
                        ++i;
                    }
                }
            }
        }

        /// <summary>
        /// return max number of connections of the pool
        /// </summary>
        public int GetMaxConnections()
        {
            return this.MaxConnections;
        }

        /// <summary>
        /// get the timeout of the pool
        /// </summary>
        public TimeSpan GetTimeOut()
        {
            return this.TimeOut;
        }


    }
}
