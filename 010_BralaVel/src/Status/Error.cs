/*
 * Holds one status value, which starts as eStato.SUCCESS until it is set.
 */
namespace BralaVel.Status
{
    public class Error
    {
	    public eStato EStatus
	    {
			get { return m_eStatus; }
			set { m_eStatus = value; }
	    }
	    
	    private eStato m_eStatus = eStato.SUCCESS;
        
    }

}
