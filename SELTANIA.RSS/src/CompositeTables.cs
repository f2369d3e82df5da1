using System;

namespace SELTANIA.RSS
{
	/// <summary>
	/// The tables of the 2D component: PDF417's bar-space patterns, MicroPDF417's row address patterns
	/// and the CC-A and CC-B sizes (ISO/IEC 15438, ISO/IEC 24728 and ISO/IEC 24723).
	/// </summary>
	internal partial class Composite
	{
		/// <summary>
		/// PDF417's symbol character patterns, clusters 0, 3 and 6 one after the other, 929 codewords
		/// each: two bytes per pattern hold its first 16 modules (1 = dark), the 17th is always light.
		/// </summary>
		private static readonly byte[] patterns = Convert.FromBase64String(
			"6uD1ePq+6nD1PPqf1GDqONQwqCDUGKgQ1uDrePW+1nDrPPWfrGDWOKwwruDXeOu+rnDXPOufrjjXHq94176vPNefr776/elw" +
			"9Lz6X9Jg6Tj0ntIw6RykINIY6Q6kENIMpAjTcOm89N+mYNM46Z6mMNMc6Y+mGNMOp3DTvOnfpzjTnqcc04+nvNPfp56nj9Fg" +
			"6Lj0XtEw6Jz0T6Ig0RjojqIQ0QyiCKIEo2DRuOjeozDRnOjPoxjRjqMMowajuNHeo5zRz6OOo97QsOhc9C+hINCY6E6hENCM" +
			"6EehCNCGoQTQg6Gw0Nzob6GY0M6hjNDHoYahg9DvocegoNBY6C6gkNBM6CegiNBGoITQQ6CCoNigzKDGoFDoF9Am0COgQeVw" +
			"8rz5X8pg5Tjynsow5Rzyj5QgyhiUEMtw5bzy35ZgyzjlnpYwyxyWGJYMl3DLvOXflzjLnpcclw6XvMvfl56X3+1g9rj7Xu0w" +
			"9pz7T9og7Rj2jtoQ7Qz2h9oI7QbJYOS48l7bYMkw5JzyT9sw7Zz2z7YgkhDJDOSHthDbDLYIk2DJuOTet2CTMMmc5M+3MNuc" +
			"7c+3GJMMtwyTuMnet7iTnMnPt5zbz7eOk9633pPPt8/ssPZc+y/ZIOyY9k7ZEOyM9kfZCOyG2QTZAsiw5FzyL9mwyJjkTrMg" +
			"kRDszuRHsxCRCMiGswjZhsiDkQKRsMjc5G+zsJGYyM6zmNnOyMezjJGGkYOR3Mjvs9yRzrPOkcezx7Pv2KDsWPYu2JDsTPYn" +
			"2IjsRtiE7EPYgtiBkKDIWOQusaCQkMhM5CexkNjM7GexiJCEyEOxhNjDsYKQ2MhusdiQzMhnsczY57HGkMOxw7HusefYUOws" +
			"9hfYSOwm2ETsI9hC2EGQUMgs5Bew0JBIyCawyNhmyCOwxJBCsMKQQZBssOyw5rDj7BbsE9ghyBaQJLBksGKwYcVg4rjxXsUw" +
			"4pyKIMUY4o6KEMUMigiKBItgxbji3oswxZziz4sYxY6LDIsGi7jF3oucxc+Ljovei8/msPNc+a/NIOaY807NEOaM80fNCOaG" +
			"zQTmg8Sw4lzxL82wxJjiTpsgiRDmzuJHmxDNjMSGmwiJBJsEibDE3OJvm7CJmObvm5jNzsTHm4yJhpuGidzE75vcic6bzonH" +
			"ie+b7+6g91j7ru6Q90z7p+6I90buhPdD7oLMoOZY8y7doMyQ927zJ92Q7sz3Z92IzITmQ92E7sPMgYigxFjiLpmgiJDETOIn" +
			"u6CZkMzM5me7kN3M7ufEQ7uImYTMw7uEiIGI2MRumdiIzMRnu9iZzMznu8zd54jDmcOI7pnuiOe77pnn7lD3LPuX7kj3Ju5E" +
			"9yPuQu5BzFDmLPMX3NDMSPc33MjuZuYj3MTMQtzCzEHcwYhQxCziF5jQiEjEJrnQmMjMZsQjucjc5ohCucSYwohBmMGIbMQ3" +
			"mOyIZrnsmOaIY7nmmOOId7n37ij3Fu4k9xPuIu4hzCjmFtxozCTmE9xk7jPcYswh3GGIKMQWmGiIJMQTuOiYZMwzuOTcc4gh" +
			"uOKYYbjhmHa49rjz9wvuEeYLzBLMEYgUmDS4dIgRmDHCsIUgwpiFEMKM4UeFCMKGhQTCg4Wwwtzhb4WYws6FjMLHhYaFg4Xc" +
			"wu+FzoXHhe/GoONY8a7GkONMxojjRsaE40PGgoSgwljhLo2ghJDjbuEnjZDGzONnjYiEhMJDjYTGw4SBhNjCbo3YhMzCZ43M" +
			"xueNxoTDhO6N7oTnjefnUPOs+dfnSPOm50Tzo+dC50HGUOMsztDGSOMmzsjnZuMjzsTGQs7CxkHOwYRQwiyM0IRI4zed0IzI" +
			"xmbCI53IzuaEQp3EjMKEQYzBhGzCN4zshGad7IzmhGOd5ozjhHeM953396j71vek+9P3oveh5yjzlu9o97bzk+9k97PvYuch" +
			"72HGKOMWzmjGJOMT3ujOZOcz3uTvc8Yh3uLOYd7hhCjCFoxohCTCE5zojGTGM73onOTOc4QhveTe84xhveKENox2hDOc9oxz" +
			"vfac873z95T7y/eS95HnFPOL7zT3m+8y5xHvMcYU4wvONMYS3nTOMsYR3nLOMd5xhBTCC4w0xhucdIwyhBG89JxyjDG88pxx" +
			"vPGMO7z794nvGu8ZzhreOt45jBqcOrx6vHmCoIKQwUyCiIKEgoKC2ILMgsaCw4LugufDUMNI4abDROGjw0LDQYJQwSyG0MNs" +
			"wSaGyMNmhsTDY4bCgkGGwYJswTeG7MN3huaCY4bjgneG9+Oo46TjouOhwyjHaOO24ZPHZOOzx2LDIcdhgiiGaIIkwROO6IZk" +
			"giKO5IZigiGO4oZhgjaGdoIzjvaGc47z89Tz0vPR45TntPPb57LjkeexwxThi8c045vPdMcywxHPcscxz3GCFMELhjTDG450" +
			"hjKCEZ70jnKGMZ7yjnGCG4Y7jnue+/vq++nzyvfa88n32eOK55rjie+655nvucMKxxrDCc86xxnfevqw/Vz1IPqY/U71EPqM" +
			"/Uf1CPqG9QT6g/UC9bD63P1v6yD1mPrO6xD1jPrH6wj1husE9YPrAuuw9dz679cg65j1ztcQ64z1x9cI64bXBOuD1wLXsOvc" +
			"9e+vINeY686vENeM68evCNeGrwTXg6+w19zr76+Y186vjNfHr4av3Nfvr86vx/Sg+lj9LvSQ+kz9J/SI+kb0hPpD9IL0gemg" +
			"9Nj6bumQ9Mz6Z+mI9MbphPTD6YLpgdOg6dj07tOQ6cz059OI6cbThOnD04LTgaeg09jp7qeQ08zp56eI08anhNPDp4Kn2NPu" +
			"p8zT56fGp8On7qfn9FD6LP0X9Ej6JvRE+iP0QvRB6ND0bPo36Mj0ZujE9GPowujB0dDo7PR30cjo5tHE6OPRwtHBo9DR7Oj3" +
			"o8jR5qPE0eOjwqPBo+zR96Pmo+Oj9/Qo+hb0JPoT9CL0Ieho9DboZPQz6GLoYdDo6HbQ5Ohz0OLQ4aHo0Pah5NDzoeKh4aH2" +
			"ofP0FPoL9BL0Eeg09BvoMugx0HToO9By0HGg9NB7oPKg8fQK9AnoGugZ0DrQOfKg+Vj8rvKQ+Uz8p/KI+UbyhPlD8oLygeWg" +
			"8tj5buWQ8sz5Z+WI8sblhPLD5YLlgcug5djy7suQ5czy58uI5cbLhOXDy4LLgZegy9jl7peQy8zl55eIy8aXhMvDl4KX2Mvu" +
			"l8zL55fGl8OX7pfn+1D9rLX4+0j9prT8+0T9o7R++0L7QfJQ+Sz8l/bQ8kj9t/bI+2b5I/bE8kL2wvJB9sHk0PJs+Tft0OTI" +
			"8mbtyPbm8mPtxOTC7cLkwe3BydDk7PJ329DJyOTm28jt5uTj28TJwtvCycHbwZPQyezk97fQk8jJ5rfI2+bJ47fEk8K3wpPB" +
			"k+zJ97fsk+a35pPjt+OT9/so/Zay/Psk/ZOyfvsisj/7IfIo+Rb2aPIk+RP2ZPsz9mLyIfZh5GjyNuzo5GTyM+zk9nPs4uRh" +
			"7OHI6OR22ejI5ORz2eTs89niyOHZ4ZHoyPaz6JHkyPOz5Nnzs+KR4bPhkfaz9pHzs/P7FP2LsX77ErE/+xHyFPkL9jT7G/Yy" +
			"8hH2MeQ08hvsdOQy7HLkMexxyHTkO9j07HvY8shx2PGQ9Mh7sfSQ8rHykPGx8ZD7sfv7CrC/+wnyCvYa8gn2GeQa7DrkGew5" +
			"yDrYesg52HmQerD6kHmw+fsF8gX2DeQN7B3IHdg98VD4rPxX8Uj4pvFE+KPxQvFB4tDxbPi34sjxZuLE8WPiwuLBxdDi7PF3" +
			"xcji5sXE4uPFwsXBi9DF7OL3i8jF5ovExeOLwovBi+zF94vmi+OL9/mo/Naa/Pmk/NOafvmimj/5ofEo+JbzaPEk+JPzZPmz" +
			"82LxIfNh4mjxNubo4mTxM+bk83Pm4uJh5uHE6OJ2zejE5OJzzeTm883ixOHN4YnoxPab6InkxPOb5M3zm+KJ4Zvhifab9onz" +
			"m/P91Lr43X790rp83T/90bo+uh/5lPzLmX77tP3bu36ZP/uy+ZG7P/ux8RT4i/M08RL3dPu78RH3cvMx93HiNPEb5nTiMu70" +
			"5nLiMe7y5nHu8cR04jvM9MRy3fTM8sRx3fLM8d3xiPTEe5n0iPK79JnyiPG78pnxu/GI+5n7/cq5fNy//cm5Prkf+YqYv/ua" +
			"+Ym5v/uZ8QrzGvEJ9zrzGfc54hrmOuIZ7nrmOe55xDrMesQ53PrMedz5iHqY+oh5ufqY+bn5/cW4vrif+YX7jfEF8w33HeIN" +
			"5h3uPcQdzD3cfYg9mH24/bhf8Kj4VvCk+FPwovCh4WjwtuFk8LPhYuFhwujhdsLk4XPC4sLhhejC9oXkwvOF4oXhhfaF8/jU" +
			"/GuNfvjSjT/40fCU+EvxtPCS8bLwkfGx4TTwm+N04TLjcuEx43HCdOE7xvTCcsbywnHG8YT0wnuN9ITyjfKE8Y3xhPuN+/zq" +
			"nXzOv/zpnT6dH/jKjL/52vjJnb/52fCK8ZrwifO68ZnzueEa4zrhGed64znnecI6xnrCOc76xnnO+YR6jPqEeZ36jPmd+b14" +
			"3r69PN6fvR69D/zlnL797b2+nJ+9n/jF+c373fCF8Y3znfe94Q3jHec9733CHcY9zn3e/YQ9jH2c/by83l+8nryPnF+837xe" +
			"vE+8L/BU8FLwUeC08FvgsuCxwXTgu8FywXGC9MF7gvKC8YL7+GqGv/hp8Erw2vBJ8NngmuG64JnhucE6w3rBOcN5gnqG+oJ5" +
			"hvn8dY6+jp/4Zfjt8EXwzfHd4I3hneO9wR3DPcd9gj2GfY79nrzPX56eno+OX57fvrjfXr6c30++jr6Hnl6+3p5Pvs++XN8v" +
			"vk6+R54vvm++Lr4nvhfgWuBZwLrAuYF6gXnwbeBN4N3AncG9gT2DfYdfj16PT59cz6+fTp9Hjy+fb79Y366/TN+nv0a/Q58u" +
			"v26fJ79nvyzfl78mvyOfF783vxa/E4evj66Pp5+sz9efpp+jj5eft5+Wn5PV8Or8qeDU+Op+qPDUfOo/qHjUPqg8/Wit8Nb8" +
			"/WSs+NZ+/WKsfNY//WGsPvro/Xau/Prk/XOufvrirj/64fXo+vb15Prz9eL14evo9fbr5PXz6+Lr4dfo6/bX5Ovz1+Kl4NL4" +
			"6X6k8NJ86T+keNI+pDzSH6Qe/TSm+NN+/TKmfNM//TGmPqYf+nT9O6d++nKnP/px9PT6e/Ty9PHp9PT76fLp8dP06fvT8tPx" +
			"ovDRfOi/onjRPqI80R+iHqIP/RqjfNG//RmjPqMf+jqjv/o59Hr0eej66PnR+tH5oXjQvqE80J+hHqEP/Q2hvqGf+h30Peh9" +
			"oLzQX6CeoI+g36BeoE+V4Mr45X6U8Mp85T+UeMo+lDzKH5Qe/LSW+Mt+/LKWfMs//LGWPpYf+XT8u5d++XKXP/lx8vT5e/Ly" +
			"8vHl9PL75fLl8cv05fvL8svx2vDtfPa/tODaeO0+tHDaPO0ftDjaHrQc2g+0DpLwyXzkv7bwknjJPrZ42z7JH7Y8kh62HpIP" +
			"tg/8mpN8yb/9uvyZt3yTPv25tz6TH7cf+TqTv/t6+Tm3v/t58nr2+vJ59vnk+u365Pnt+cn6yfmy4Nl47L6ycNk87J+yONke" +
			"shzZD7IOsgeReMi+s3iRPMifszzZn7MekQ+zD/yNkb79nbO+kZ+zn/kd+z3yPfZ95H3s/cj9sXDYvOxfsTjYnrEc2I+xDrEH" +
			"kLzIX7G8kJ6xnpCPsY+Q37HfsLjYXrCc2E+wjrCHkF6w3pBPsM+wXNgvsE6wR5AvsG+wLrAnivDFfOK/injFPoo8xR+KHooP" +
			"/FqLfMW//FmLPosf+LqLv/i58XrxeeL64vnF+sX5muDNeOa+mnDNPOafmjjNHpoczQ+aDpoHiXjEvpt4iTzEn5s8zZ+bHokP" +
			"mw/8TYm+/N2bvomfm5/4nfm98T3zfeJ95v3E/d1w7rz3X7pg3Tjunrow3Rzuj7oY3Q66DN0HugaZcMy85l+7cJk4zJ67ON2e" +
			"zI+7HJkOuw6ZB7sHiLzEX5m8iJ67vJmeiI+7npmPu4+I35nfu9+5YNy47l65MNyc7k+5GNyOuQzch7kGuQOYuMxeubiYnMxP" +
			"uZzcz7mOmIe5h4hemN6IT7nemM+5z7iw3FzuL7iY3E64jNxHuIa4g5hczC+43JhOuM6YR7jHiC+Yb7jvuFjcLrhM3Ce4RrhD" +
			"mC64bpgnuGe4LNwXuCa4I5gXuDe4FrgThXjCvoU8wp+FHoUPhb6Fn/hd8L3hfcL9jXDGvONfjTjGno0cxo+NDo0HhLzCX428" +
			"hJ6NnoSPjY+E343fnWDOuOdenTDOnOdPnRjOjp0MzoedBp0DjLjGXp24jJzGT52cjI6djoyHnYeEXozehE+d3ozPnc/esO9c" +
			"96+9IN6Y7069EN6M70e9CN6GvQTeg70CnLDOXOcvvbCcmM5OvZjezs5HvYychr2GnIO9g4xcxi+c3IxOvdyczoxHvc6cx73H" +
			"hC+Mb5zvve+8oN5Y7y68kN5M7ye8iN5GvITeQ7yCvIGcWM4uvNicTM4nvMzeZ7zGnEO8w4wunG6MJ7zunGe857xQ3izvF7xI" +
			"3ia8RN4jvEK8QZwszhe8bJwmvGacI7xjjBecN7x3vCjeFrwk3hO8IrwhnBa8NpwTvDO8FN4LvBK8EZwLvBuCvMFfgp6Cj4Lf" +
			"hrjDXoacw0+GjoaHgl6G3oJPhs+OsMdc46+OmMdOjozHR46GjoOGXMMvjtyGTo7OhkeOx4Ivhm+O756gz1jnrp6Qz0znp56I" +
			"z0aehM9DnoKegY5Yxy6e2I5MxyeezM9nnsaOQ57Dhi6OboYnnu6OZ57n31DvrPfX30jvpt9E76PfQt9BnlDPLOeXvtCeSM8m" +
			"vsjfZs8jvsSeQr7CnkG+wY4sxxeebI4mvuyeZo4jvuaeY77jhheON553vvffKO+W3yTvk98i3yGeKM8WvmieJM8TvmTfM75i" +
			"niG+YY4WnjaOE752njO+c98U74vfEt8RnhTPC740nhK+Mp4RvjGOC54bvjvfCt8Jngq+Gp4JvhmBXoFPg1zBr4NOg0eBL4Nv" +
			"h1jDrodMw6eHRodDgy6HboMnh2ePUMes49ePSMemj0THo49Cj0GHLMOXj2zHt49mhyOPY4MXhzePd8+o59bPpOfTz6LPoY8o" +
			"x5afaM+2x5OfZI8in2KPIZ9hhxaPNocTn3aPM59z79T36+/S79HPlOfL37TPkt+yz5HfsY8Ux4ufNI8Sv3SfMo8Rv3KfMb9x" +
			"hwuPG587v3vvyu/Jz4rfms+J35mPCp8ajwm/Op8Zvznvxc+F342PBZ8Nvx2BroGng6zB14Omg6OBl4O3h6jD1oekw9OHooeh" +
			"g5aHtoOTh7PH1OPrx9LH0YeUw8uPtMfbj7KHkY+xg4uHm4+75+rn6cfKz9rHyc/Zh4qPmoeJn7qPmZ+55+XHxc/Nh4WPjZ+d" +
			"gdaB04PUweuD0oPRgcuD28Pqw+mDyofag8mH2eP1");

		/// <summary>MicroPDF417's left and right row address patterns 1 to 52, 10 modules each.</summary>
		private static readonly int[] sideRAP =
		{
			802, 930, 946, 818, 882, 890, 826, 954, 922, 986, 970, 906, 778,
			794, 786, 914, 978, 982, 980, 916, 948, 932, 934, 942, 940, 936,
			808, 812, 814, 806, 822, 950, 918, 790, 788, 820, 884, 868, 870,
			878, 876, 872, 840, 856, 860, 862, 846, 844, 836, 838, 834, 866
		};

		/// <summary>MicroPDF417's centre row address patterns 1 to 52, 10 modules each.</summary>
		private static readonly int[] centreRAP =
		{
			718, 590, 622, 558, 550, 566, 534, 530, 538, 570, 562, 546, 610,
			626, 634, 762, 754, 758, 630, 628, 612, 614, 582, 578, 706, 738,
			742, 740, 748, 620, 556, 552, 616, 744, 712, 716, 708, 710, 646,
			654, 652, 668, 664, 696, 688, 656, 720, 592, 600, 604, 732, 734
		};

		/// <summary>
		/// CC-A sizes, smallest first for each width: columns, data bits, rows, error correction
		/// codewords, then the first row's left, centre and right row address patterns and its cluster.
		/// </summary>
		private static readonly int[] sizesA =
		{
			2,  59,   5,   4,  39,   0,  19,   6,
			2,  78,   6,   4,   1,   0,  33,   0,
			2,  88,   7,   5,  32,   0,  12,   3,
			2, 108,   8,   5,   8,   0,  40,   3,
			2, 118,   9,   6,  14,   0,  46,   3,
			2, 138,  10,   6,  43,   0,  23,   0,
			2, 167,  12,   7,  20,   0,  52,   3,
			3,  78,   4,   4,  11,  43,  23,   3,
			3,  98,   5,   5,   1,  33,  13,   0,
			3, 118,   6,   6,   5,  37,  17,   3,
			3, 138,   7,   7,  15,  47,  27,   6,
			3, 167,   8,   7,  21,   1,  33,   6,
			4,  78,   3,   4,  40,  20,  52,   0,
			4, 108,   4,   5,  43,  23,   3,   0,
			4, 138,   5,   6,  46,  26,   6,   0,
			4, 167,   6,   7,  34,  14,  46,   0,
			4, 197,   7,   8,  29,   9,  41,   3
		};

		/// <summary>
		/// CC-B sizes, as MicroPDF417's, smallest first for each width: columns, data codewords, rows,
		/// error correction codewords, then the first row's left, centre and right row address patterns
		/// and its cluster.
		/// </summary>
		private static readonly int[] sizesB =
		{
			2,   8,   8,   8,   1,   0,   1,   0,
			2,  13,  11,   9,   1,   0,   9,   0,
			2,  19,  14,   9,   8,   0,   8,   3,
			2,  24,  17,  10,  36,   0,  36,   6,
			2,  29,  20,  11,  19,   0,  19,   0,
			2,  33,  23,  13,   9,   0,  17,   6,
			2,  37,  26,  15,  27,   0,  35,   6,
			3,   6,   6,  12,   1,   1,   1,   0,
			3,  10,   8,  14,   7,   7,   7,   0,
			3,  14,  10,  16,  15,  15,  15,   6,
			3,  18,  12,  18,  25,  25,  25,   0,
			3,  24,  15,  21,  37,  37,  37,   0,
			3,  34,  20,  26,   1,  17,  33,   0,
			3,  46,  26,  32,   1,   9,  17,   0,
			3,  58,  32,  38,  21,  29,  37,   6,
			3,  70,  38,  44,  15,  31,  47,   6,
			3,  82,  44,  50,   1,  25,  49,   0,
			4,   8,   4,   8,  47,  19,  43,   3,
			4,  12,   6,  12,   1,   1,   1,   0,
			4,  18,   8,  14,   7,   7,   7,   0,
			4,  24,  10,  16,  15,  15,  15,   6,
			4,  30,  12,  18,  25,  25,  25,   0,
			4,  39,  15,  21,  37,  37,  37,   0,
			4,  54,  20,  26,   1,  17,  33,   0,
			4,  72,  26,  32,   1,   9,  17,   0,
			4,  90,  32,  38,  21,  29,  37,   6,
			4, 108,  38,  44,  15,  31,  47,   6,
			4, 126,  44,  50,   1,  25,  49,   0
		};
	}
}
